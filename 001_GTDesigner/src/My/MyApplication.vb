Imports GTDesigner.frmmain
Namespace My

Partial Friend Class MyApplication

End Class

End Namespace
