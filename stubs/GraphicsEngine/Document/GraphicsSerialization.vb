' Stand-in for the graphics engine (GraphicsEngine.GraphicsSerialization): the generic XML of property bags, used
' for documents, clipboard, clones, undo snapshots and styles. An object is <Object Type="...">, each property an
' element named after it: plain values as invariant text, value types as their fields ("x,y,z"), objects and
' lists as nested <Object> elements.
Imports System.Xml
Imports System.Globalization
Imports System.Reflection
Imports GraphicsEngine.GraphicsTypes

Namespace GraphicsEngine.GraphicsSerialization

    Public NotInheritable Class GraphicsXMLSerializer
        Public Const ObjectElement As String = "Object"

        Public Shared Function Write(ByVal o As GraphicsPropertyObject, ByVal doc As XmlDocument, ByVal flags As GraphicsXMLFlags) As XmlElement
            Dim el As XmlElement = doc.CreateElement(ObjectElement)
            el.SetAttribute("Type", GraphicsTypeRegistry.GetTypeName(o.GetType()))
            For Each p As GraphicsProperty In o.Properties
                If (flags And GraphicsXMLFlags.Styles) <> 0 AndAlso p.IsContent Then Continue For
                el.AppendChild(WriteValue(doc, p.Name, o.GetValue(p.Name), flags))
            Next
            o.WriteExtraXML(el, flags)
            Return el
        End Function

        Private Shared Function WriteValue(ByVal doc As XmlDocument, ByVal name As String, ByVal value As Object, ByVal flags As GraphicsXMLFlags) As XmlElement
            Dim e As XmlElement = doc.CreateElement(name)
            If TypeOf value Is GraphicsPropertyObject Then
                e.AppendChild(Write(DirectCast(value, GraphicsPropertyObject), doc, flags))
            ElseIf TypeOf value Is GraphicsPropertiesList Then
                For Each item As Object In DirectCast(value, GraphicsPropertiesList)
                    If TypeOf item Is GraphicsPropertyObject Then
                        e.AppendChild(Write(DirectCast(item, GraphicsPropertyObject), doc, flags))
                    Else
                        e.AppendChild(doc.CreateElement("Item")).InnerText = FormatValue(item)
                    End If
                Next
            ElseIf value IsNot Nothing AndAlso FormatValue(value) <> "" Then
                e.InnerText = FormatValue(value)
            End If
            Return e
        End Function

        Private Shared Function ValueFields(ByVal t As Type) As FieldInfo()
            Return t.GetFields(BindingFlags.Instance Or BindingFlags.Public)
        End Function

        Public Shared Function FormatValue(ByVal v As Object) As String
            If v Is Nothing Then Return ""
            Dim t As Type = v.GetType()
            If TypeOf v Is String OrElse t.IsEnum OrElse TypeOf v Is Boolean Then Return v.ToString()
            If t.IsPrimitive Then Return Convert.ToString(v, CultureInfo.InvariantCulture)
            If t.IsValueType Then
                Dim parts As New List(Of String)
                For Each f As FieldInfo In ValueFields(t)
                    parts.Add(Convert.ToString(f.GetValue(v), CultureInfo.InvariantCulture))
                Next
                Return String.Join(",", parts)
            End If
            Return v.ToString()
        End Function

        Public Shared Function ParseValue(ByVal text As String, ByVal t As Type) As Object
            If t Is GetType(String) Then Return text
            If t.IsEnum Then Return [Enum].Parse(t, text, True)
            If t.IsPrimitive Then Return Convert.ChangeType(text, t, CultureInfo.InvariantCulture)
            If t.IsValueType Then
                ' Built through the constructor that takes the fields in order (VB copies boxed values, so
                ' setting fields on a boxed value would be lost).
                Dim parts() As String = text.Split(","c)
                Dim fields() As FieldInfo = ValueFields(t)
                Dim values(fields.Length - 1) As Object
                For i As Integer = 0 To fields.Length - 1
                    Dim part As String = If(i < parts.Length, parts(i).Trim(), "0")
                    values(i) = Convert.ChangeType(part, fields(i).FieldType, CultureInfo.InvariantCulture)
                Next
                Return Activator.CreateInstance(t, values)
            End If
            Return text
        End Function

        Private Shared Function IsIgnored(ByVal p As GraphicsProperty, ByVal ignores() As GraphicsProperty) As Boolean
            If ignores Is Nothing Then Return False
            For Each i As GraphicsProperty In ignores
                If i IsNot Nothing AndAlso String.Equals(i.Name, p.Name, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        Private Shared Function FirstObjectElement(ByVal parent As XmlElement) As XmlElement
            For Each n As XmlNode In parent.ChildNodes
                If TypeOf n Is XmlElement AndAlso n.Name = ObjectElement Then Return DirectCast(n, XmlElement)
            Next
            Return Nothing
        End Function

        ''' <summary>Applies the properties found in el to o; unknown and ignored properties are skipped.</summary>
        Public Shared Sub Read(ByVal o As GraphicsPropertyObject, ByVal el As XmlElement, ByVal ignores() As GraphicsProperty)
            For Each n As XmlNode In el.ChildNodes
                Dim child = TryCast(n, XmlElement)
                If child Is Nothing OrElse Not o.HasProperty(child.Name) Then Continue For
                Dim p As GraphicsProperty = o.GetProperty(child.Name)
                If IsIgnored(p, ignores) Then Continue For
                Try
                    Dim current As Object = o.GetValue(p.Name)
                    If TypeOf current Is GraphicsPropertiesList Then
                        Dim list = DirectCast(current, GraphicsPropertiesList)
                        list.Clear()
                        For Each itemNode As XmlNode In child.ChildNodes
                            Dim itemEl = TryCast(itemNode, XmlElement)
                            If itemEl Is Nothing Then Continue For
                            If itemEl.Name = ObjectElement Then list.Add(Create(itemEl)) Else list.Add(itemEl.InnerText)
                        Next
                    ElseIf p.IsComposite Then
                        Dim inner As XmlElement = FirstObjectElement(child)
                        If inner Is Nothing Then Continue For
                        Dim cur = TryCast(current, GraphicsPropertyObject)
                        ' An object of the same type is updated in place, so references held to it stay good.
                        If cur IsNot Nothing AndAlso GraphicsTypeRegistry.GetTypeName(cur.GetType()) = inner.GetAttribute("Type") Then
                            Read(cur, inner, Nothing)
                        Else
                            o.SetValue(p.Name, Create(inner))
                        End If
                    Else
                        o.SetValue(p.Name, ParseValue(child.InnerText, p.PropertyType))
                    End If
                Catch ex As Exception
                    GraphicsLogging.WriteError(ex, "XML " & p.Name)
                End Try
            Next
            o.ReadExtraXML(el)
        End Sub

        ''' <summary>A new object of the element's Type with its properties read.</summary>
        Public Shared Function Create(ByVal el As XmlElement) As GraphicsPropertyObject
            Dim o As GraphicsPropertyObject = GraphicsTypeRegistry.Create(el.GetAttribute("Type"))
            Read(o, el, Nothing)
            Return o
        End Function
    End Class

End Namespace

Namespace GraphicsEngine

    Public NotInheritable Class GraphicsXML
        ''' <summary>Parses invariant text first ("1.5"), then the current culture.</summary>
        Public Shared Function SingleTryParse(ByVal s As String, ByRef v As Single) As Boolean
            If Single.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) Then Return True
            Return Single.TryParse(s, v)
        End Function
    End Class

End Namespace
