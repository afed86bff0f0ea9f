' TEMPORARY, delete on merge: placeholders for what other branches bring (the Excel stand-in in
' stubs/, and the exam model's clsExam and clsXml), so that this branch builds and its tests run
' on their own. Delete this file and the <Compile Remove> list in MOS365.vbproj together.
Namespace Global.Microsoft.Office.Interop.Excel
    Public Interface Application
        ReadOnly Property Application As Application
        ReadOnly Property CommandBars As CommandBars
        Property Visible As Boolean
        Property DisplayAlerts As Boolean
        ReadOnly Property Workbooks As Object
        Sub Quit()
    End Interface
    Public Interface Workbook
        Sub Close(ByVal saveChanges As Object)
    End Interface
    Public Interface CommandBars
        Function Item(ByVal index As Object) As CommandBar
    End Interface
    Public Interface CommandBar
        Property Visible As Boolean
    End Interface
End Namespace

Public Class clsExam
End Class

Public Class clsBackup
    Public Shared Function IsExist() As Boolean
        Return IO.File.Exists(IO.Path.Combine(clsMosBase.GetHistoyFolderPath, "backup.xml"))
    End Function
End Class

Public Class clsXml
    Public Shared Function LoadXml(ByVal path As String, ByVal isCreate As Boolean) As XmlDocument
        Return Nothing
    End Function
    Public Shared Function GetRootNode(ByVal doc As XmlDocument) As XmlNode
        Return Nothing
    End Function
End Class
