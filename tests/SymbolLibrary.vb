' The symbol library that several test classes need: symbol drawings (in the stand-in's drawing
' format) with the .cfg files that HMapSymbols reads, in a folder of their own that becomes the
' plug-in's symbol folder, and references of such symbols (with attributes) in a test drawing;
' with the set-up that the test classes share: entities added to model space, attribute values
' read back, modal dialogs worked while a job runs.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Friend Module SymbolLibrary

    ''' <summary>A symbol's entities: a circle and the attribute definitions, one under the other.</summary>
    Private Sub AddSymbolEntities(tr As Transaction, btr As BlockTableRecord, tags As String())
        Dim c As New Circle(Point3d.Origin, Vector3d.ZAxis, 0.5)
        btr.AppendEntity(c)
        tr.AddNewlyCreatedDBObject(c, True)
        For i As Integer = 0 To tags.Length - 1
            Dim ad As New AttributeDefinition(New Point3d(0.6, -0.3 * i, 0), "", tags(i), tags(i), ObjectId.Null) With {.Height = 0.25}
            btr.AppendEntity(ad)
            tr.AddNewlyCreatedDBObject(ad, True)
        Next
    End Sub

    ''' <summary>Writes a symbol drawing (a circle and the attribute definitions) and its .cfg (lines given with LF).</summary>
    Friend Sub WriteSymbol(dir As String, name As String, cfg As String, ParamArray tags As String())
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                AddSymbolEntities(tr, tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), tags)
                tr.Commit()
            End Using
            db.SaveAs(IO.Path.Combine(dir, name & ".DWG"), DwgVersion.Current)
        End Using
        IO.File.WriteAllText(IO.Path.Combine(dir, name & ".cfg"), cfg.Replace(vbLf, vbCrLf))
    End Sub

    ''' <summary>The build's install root (bin/TORTERIOHMap/install) beside the tests' output folder, which holds the plug-in.</summary>
    Friend Function ShippedInstallRoot() As String
        Dim dllDir As String = IO.Path.GetDirectoryName(GetType(TORTERIO.HMap.UC_HMapAsciiInOut).Assembly.Location)
        Return IO.Path.GetFullPath(IO.Path.Combine(dllDir, "..", "..", "TORTERIOHMap", "install"))
    End Function

    ''' <summary>
    ''' A new, empty symbol folder "Symbols\HMap" under a new apps folder; both become the plug-in's
    ''' settings (no preferred folder). Returns the symbol folder.
    ''' </summary>
    Friend Function NewFolder() As String
        Dim root As String = IO.Path.Combine(IO.Path.GetTempPath(), "hmapsym_" & Guid.NewGuid().ToString("N"))
        Dim dir As String = IO.Path.Combine(root, "Symbols", "HMap")
        IO.Directory.CreateDirectory(dir)
        Dim st As TORTERIO.HMap.My.MySettings = TORTERIO.HMap.My.MySettings.Default
        st.TORTERIOAcadAppsPath = root
        st.HMapSymbolDir = "<TORTERIOAcadAppsPath>\Symbols\HMap"
        st.HMapSymbolDirPreferred = ""
        Return dir
    End Function

    ''' <summary>
    ''' Inserts a reference of the symbol at pos with the attribute values in the order of tags;
    ''' the block is defined in the drawing (like the symbol drawing) when it is not there yet.
    ''' </summary>
    Friend Function AddReference(doc As Document, name As String, pos As Point3d, tags As String(), values As String()) As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForWrite)
            If Not bt.Has(name) Then
                Dim def As New BlockTableRecord With {.Name = name}
                bt.Add(def)
                tr.AddNewlyCreatedDBObject(def, True)
                AddSymbolEntities(tr, def, tags)
            End If
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim br As New BlockReference(pos, bt(name))
            ms.AppendEntity(br)
            tr.AddNewlyCreatedDBObject(br, True)
            Dim i As Integer = 0
            For Each id As ObjectId In CType(tr.GetObject(bt(name), OpenMode.ForRead), BlockTableRecord)
                Dim ad As AttributeDefinition = TryCast(tr.GetObject(id, OpenMode.ForRead), AttributeDefinition)
                If ad Is Nothing Then Continue For
                Dim ar As New AttributeReference()
                ar.SetAttributeFromBlock(ad, br.BlockTransform)
                ar.TextString = If(i < values.Length, values(i), "")
                br.AttributeCollection.AppendAttribute(ar)
                tr.AddNewlyCreatedDBObject(ar, True)
                i += 1
            Next
            tr.Commit()
            Return br.ObjectId
        End Using
    End Function

    ''' <summary>Adds an entity to model space (on the layer, made when missing, if one is given); returns its id.</summary>
    Friend Function AddEntity(doc As Document, ent As Entity, Optional layer As String = Nothing) As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            If layer IsNot Nothing Then
                Dim lt As LayerTable = tr.GetObject(doc.Database.LayerTableId, OpenMode.ForWrite)
                If Not lt.Has(layer) Then
                    Dim ltr As New LayerTableRecord With {.Name = layer}
                    lt.Add(ltr)
                    tr.AddNewlyCreatedDBObject(ltr, True)
                End If
                ent.Layer = layer
            End If
            Dim id As ObjectId = ms.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)
            tr.Commit()
            Return id
        End Using
    End Function

    ''' <summary>The value of the attribute with the tag of a block reference (Nothing without one).</summary>
    Friend Function Att(doc As Document, id As ObjectId, tag As String) As String
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each aid As ObjectId In CType(tr.GetObject(id, OpenMode.ForRead), BlockReference).AttributeCollection
                Dim ar As AttributeReference = tr.GetObject(aid, OpenMode.ForRead)
                If ar.Tag = tag Then Return ar.TextString
            Next
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs action; each modal form that opens meanwhile (also one opened from another) is handed
    ''' to onForm once, outside the timer's tick, and closed if onForm leaves it open.
    ''' </summary>
    Friend Sub WhileModal(action As Action, onForm As Action(Of System.Windows.Forms.Form))
        Dim known As New HashSet(Of System.Windows.Forms.Form)(System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form))
        Using t As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
                                       If f.Modal AndAlso f.Visible AndAlso known.Add(f) Then
                                           f.BeginInvoke(New Action(Sub()
                                                                        onForm(f)
                                                                        If f.Visible Then f.Close()
                                                                    End Sub))
                                       End If
                                   Next
                               End Sub
            t.Start()
            action()
            t.Stop()
        End Using
    End Sub

End Module
