' Shared set-up of the tests: the BricsCAD stand-in with a fresh drawing, messages written to the
' console instead of dialogs, prompts answered from the editor's queue. The tests start where the
' plug-in's Initialize goes on after its licence check (see DESIGN.md): they connect the library
' and call the palette, the commands and the tab handlers directly.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports TORTERIO.TORTERIOTools

Public Module TestHost

    Private pReady As Boolean

    ''' <summary>Opens a new drawing, makes it current and empties the answer queue.</summary>
    Public Function NewDrawing() As Document
        If Not pReady Then
            TORTERIOMessaging.ShowDialogs = False
            System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US", False)
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcConnect()
            pReady = True
        End If
        Editor.Answers.Clear()
        Return Application.DocumentManager.Add("")
    End Function

    ''' <summary>Queues answers for the coming prompts (texts as typed, points, object ids...).</summary>
    Public Sub Answer(ParamArray values As Object())
        For Each v As Object In values
            Editor.Answers.Enqueue(v)
        Next
    End Sub

    ''' <summary>The ids of the model space entities of the drawing, of one DXF type when given.</summary>
    Public Function ModelSpaceIds(doc As Document, Optional dxfName As String = Nothing) As List(Of ObjectId)
        Dim ids As New List(Of ObjectId)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            For Each id As ObjectId In ms
                If dxfName Is Nothing OrElse id.ObjectClass.DxfName = dxfName Then ids.Add(id)
            Next
            tr.Commit()
        End Using
        Return ids
    End Function

    ''' <summary>A private shared field of a class of the plug-in (a WithEvents field is a property).</summary>
    Public Function SharedField(type As Type, name As String) As Object
        Const flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static
        Dim f As Reflection.FieldInfo = type.GetField(name, flags)
        If f IsNot Nothing Then Return f.GetValue(Nothing)
        Return type.GetProperty(name, flags).GetValue(Nothing)
    End Function

End Module
