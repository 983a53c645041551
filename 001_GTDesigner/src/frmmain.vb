Imports GraphicsEngine
Imports GT = GraphicsEngine.GraphicsTypes
Imports GS = GraphicsEngine.GraphicsSerialization
Imports GraphicsUI
Imports System.Xml
Imports GraphicsEngine.GraphicsAnimation
Imports GraphicsEngine.GraphicsEffects
Imports System.Windows.Forms
Imports GraphicsEngine.GraphicsTypes

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmmain
    Inherits System.Windows.Forms.Form

#Region "Member Variables"

    ''' <summary>
    ''' The instance of the Graphics Engine
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Instance As GraphicsInstance

    ''' <summary>
    ''' The main D3D window, which is used to draw the application
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Window As GraphicsWindow

    ''' <summary>
    ''' Declared without WithEvents, so no Handles clause can name it; any handler for its events
    ''' has to be attached with AddHandler and removed with RemoveHandler.
    ''' </summary>
    Private m_SwapChain9 As D2DEngine.D3D9SwapChainDestination

    ''' <summary>
    ''' The GT File filter (GT/GTXML)
    ''' </summary>
    ''' <remarks></remarks>
    Private Const GT_FILTER As String = "GT Documents (*.gtxml;*.gtzip)|*.gtxml;*.gtzip|GT Zip (*.gtzip)|*.gtzip|GT XML (*.gtxml)|*.gtxml"

    ''' <summary>
    ''' The type of the event that's currently happening
    ''' </summary>
    ''' <remarks></remarks>
    Private m_CurrentEvent As GraphicsEventType

    ''' <summary>
    ''' The currently panned zoom amount
    ''' </summary>
    ''' <remarks></remarks>
    Private m_PanZoom As GraphicsVector

    ''' <summary>
    ''' The current filename
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Filename As String

    ''' <summary>
    ''' Handles manipulations with Brushes on the Ribbon
    ''' </summary>
    ''' <remarks></remarks>
    Private m_FillBrush As UIBrushManager

    ''' <summary>
    ''' Handles manipulations with Brushes on the Ribbon
    ''' </summary>
    ''' <remarks></remarks>
    Private m_StrokeBrush As UIBrushManager

    ''' <summary>
    ''' Handles manipulations with Text on the Ribbon
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Text As UITextManager

    ''' <summary>
    ''' Handles manipulations with Animations on the Ribbon
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Transitions As UIAnimationsManager

    ''' <summary>
    ''' Handles manipulations with Ordering on the Ribbon
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Arrange As UIArrangeManager

    ''' <summary>
    ''' Handles manipulations with format painting on the Ribbon
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Format As UIFormatManager

    ''' <summary>
    ''' Handles manipulations with effects on the Ribbon
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Effects As UIEffectsManager

    ''' <summary>
    ''' Handles manipulations with styles on the Ribbon
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Styles As UIStylesManager

    ''' <summary>
    ''' Handles manipulations with data on the Ribbon
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Data As UIDataManager

    ''' <summary>
    ''' The main window title
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Title As String

    ''' <summary>
    ''' A stopwatch used to measure FPS
    ''' </summary>
    ''' <remarks></remarks>
    Private m_StopWatch As Stopwatch

    ''' <summary>
    ''' Set to > 0 while updating
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Updating As Integer

#End Region

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents gUndo As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents gClipboard As C1.Win.C1Ribbon.RibbonGroup
    ''' <summary>
    ''' Counterparts of cmdCutSmall, cmdCopySmall and cmdPasteSmall, kept as separate objects with
    ''' their own enabled state.
    ''' </summary>
    Friend WithEvents cmdCut As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents cmdCopy As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents cmdPaste As C1.Win.C1Ribbon.RibbonButton
    ''' <summary>
    ''' Counterparts of cmdUndoSmall and cmdRedoSmall, kept as separate objects with their own
    ''' enabled state.
    ''' </summary>
    Friend WithEvents cmdUndoBig As C1.Win.C1Ribbon.RibbonSplitButton
    Friend WithEvents cmdRedoBig As C1.Win.C1Ribbon.RibbonSplitButton
    Friend WithEvents cmdSkewReset As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents cmdCropReset As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents cmdRadiusReset As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents cmdSafeAreas As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents ctxRightClick As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmdPlayTransitions As GraphicsUI.UIButton
    Friend WithEvents cmdPlayInOutTransitions As GraphicsUI.UIButton
    Friend WithEvents RibbonToolBar5 As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents gTransitionExtra As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents cboAxis As C1.Win.C1Ribbon.RibbonComboBox
    ''' <summary>
    ''' Setting Value outside Minimum to Maximum throws ArgumentOutOfRangeException. Dragging only
    ''' reaches Maximum - LargeChange + 1, so with Minimum 0, Maximum 100 and LargeChange 10 the
    ''' user can scroll to 91 at most.
    ''' </summary>
    Friend WithEvents ContentHScroll As System.Windows.Forms.HScrollBar
    ''' <summary>
    ''' The same range rules as ContentHScroll apply to this vertical bar.
    ''' </summary>
    Friend WithEvents ContentVScroll As System.Windows.Forms.VScrollBar
    Friend WithEvents cmdFitWindow As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents cmdRTL As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents cboFontWeight As C1.Win.C1Ribbon.RibbonComboBox
    Friend WithEvents cmdAlignLock As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents cmdAnimationReport As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents cmdResize As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents cboStrokeCorners As C1.Win.C1Ribbon.RibbonComboBox
    Friend WithEvents toolQRCode As System.Windows.Forms.ToolStripButton
    Friend WithEvents chkDataVisible As C1.Win.C1Ribbon.RibbonCheckBox
    Friend WithEvents gBounding As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents mnuBoundingSource As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RibbonSeparator5 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator6 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents txtBoundingX0 As GTDesigner.UIDragNumberBoxHost
    Friend WithEvents txtBoundingX1 As GTDesigner.UIDragNumberBoxHost
    Friend WithEvents txtBoundingY0 As GTDesigner.UIDragNumberBoxHost
    Friend WithEvents txtBoundingY1 As GTDesigner.UIDragNumberBoxHost
    Friend WithEvents mnuTextLineHeight As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents gAnchor As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents cboAnchor As C1.Win.C1Ribbon.RibbonComboBox

End Class
