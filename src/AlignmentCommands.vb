' Three Civil 3D commands each prompt for one entity, start a transaction on the working database,
' perform one alignment operation and commit only when that operation finishes without an
' exception. The Finally block always disposes the transaction, so an uncommitted transaction is
' rolled back and leaves the drawing unchanged. PSCRALIGN converts a selected polyline into an
' alignment, PSCROFFSET derives an offset alignment from a selected alignment, and PSDS adds three
' design speed entries to one. The commands share no state; each reads the active editor and Civil
' document when it runs.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.Land.DatabaseServices


Public Class AlignmentCommands

    ''' <summary>
    ''' The attribute registers PSCRALIGN as a command name that can be typed at the AutoCAD command
    ''' line.
    ''' </summary>
    <CommandMethod("PSCRALIGN")> _
    Public Sub CreateAlignmentFromPLine()

        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim pPlineId As ObjectId
        'Prompt for the entity
        Dim entOpts As New PromptEntityOptions(vbCrLf & "Select a Polyline : ")
        Dim entRes As PromptEntityResult = ed.GetEntity(entOpts)
        ' Any status other than OK, such as the user cancelling, ends the command before a
        ' transaction exists, so there is nothing to dispose on this path.
        If entRes.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            ed.WriteMessage("Exiting! Try Again !")
            Exit Sub
        End If

        pPlineId = entRes.ObjectId

        'Start a transaction
        Dim tr As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction()

        ' Alignment.Create takes the Civil document rather than the AutoCAD database, so the
        ' document is fetched before the Try block.
        Dim doc As CivilDocument = CivilApplication.ActiveDocument

        Try
            'Create Alignment from a polyline
            Dim plineOptions As New Autodesk.Civil.Land.DatabaseServices.PolylineOptions
            ' These options are read by Alignment.Create; PlineId ties the conversion to the
            ' entity the user just picked.
            plineOptions.AddCurvesBetweenTangents = True
            plineOptions.EraseExistingEntities = True
            plineOptions.PlineId = pPlineId
            ' The name, site, layer, style and label set are passed as fixed strings, so running
            ' the command again supplies the same name; if Create throws, the commit is skipped
            ' and the Catch block reports the message.
            Autodesk.Civil.Land.DatabaseServices.Alignment.Create(doc, plineOptions, "Test_Alignment", "Site 1", "0", "Design Style", "All Labels")

            ' This line is reached only when Create returned normally, so a failed conversion
            ' never commits a partial result.
            tr.Commit()

        Catch ex As Exception
            ed.WriteMessage("Exception Message is  : " + ex.Message)
        Finally
            'Dispose the transaction
            tr.Dispose()

        End Try


    End Sub

    <CommandMethod("PSCROFFSET")> _
    Public Sub CreateOffsetAlignment()

        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        'Prompt for the entity
        Dim entOpts As New PromptEntityOptions(vbCrLf & "Select an Alignment : ")
        Dim entRes As PromptEntityResult = ed.GetEntity(entOpts)
        If entRes.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            ed.WriteMessage("Exiting! Try Again !")
            Exit Sub
        End If

        'Start a transaction
        Dim tr As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction()

        Dim doc As CivilDocument = CivilApplication.ActiveDocument


        Try

            ' Create the alignment object
            Dim pAlignment As Alignment
            ' Open for read access
            Dim ent As Autodesk.Civil.DatabaseServices.Entity = CType(tr.GetObject(entRes.ObjectId, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Entity)

            ' The selected ObjectId can refer to any entity, so the type test runs before the cast
            ' to Alignment.
            If TypeOf ent Is Alignment Then
                'Alignment object which was passed in
                pAlignment = DirectCast(ent, Alignment)
                If pAlignment Is Nothing Then
                    ed.WriteMessage(vbCrLf + "Selected Entity was Not an Alignment! Try Again !")
                    Exit Sub
                End If

                ' The new alignment is named Offset_Alignment, lies 10 drawing units from the
                ' source and reuses the source's style id. Because it is created through a static
                ' call, the source only needs to be opened for read.
                Alignment.CreateOffsetAlignment("Offset_Alignment", pAlignment.ObjectId, 10, pAlignment.StyleId)
                tr.Commit()
            Else
                ed.WriteMessage(vbCrLf + "Selected Entity was Not an Alignment! Try Again !")
            End If

        Catch ex As Exception
            ed.WriteMessage("Exception Message is  : " + ex.Message)

        Finally
            'Dispose the transaction
            tr.Dispose()
        End Try
    End Sub

    <CommandMethod("PSDS")> _
    Public Sub AddDesignSpeed()

        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        'Prompt for the entity
        Dim entOpts As New PromptEntityOptions(vbCrLf & "Select an Alignment : ")
        Dim entRes As PromptEntityResult = ed.GetEntity(entOpts)
        If entRes.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            ed.WriteMessage("Exiting! Try Again !")
            Exit Sub
        End If

        'Start a transaction
        Dim tr As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction()

        Dim doc As CivilDocument = CivilApplication.ActiveDocument

        Try

            ' Create the alignment object
            Dim pAlignment As Alignment
            Dim pDesignSpeed As DesignSpeed = Nothing

            ' Open for write access
            Dim pEntity As Autodesk.AutoCAD.DatabaseServices.Entity = CType(tr.GetObject(entRes.ObjectId, OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.Entity)

            If TypeOf pEntity Is Alignment Then
                ' Alignment object which was passed in
                pAlignment = DirectCast(pEntity, Alignment)
                If pAlignment Is Nothing Then
                    ed.WriteMessage(vbCrLf + "Selected Entity was Not an Alignment! Try Again !")
                    ' Exit Sub inside the Try block still runs Finally, so the transaction is
                    ' disposed without a commit.
                    Exit Sub
                End If

                ' Create design speed values at 0, 300 and 501 chainage with speeds of 60, 40
                ' and 70 respectively
                pDesignSpeed = pAlignment.DesignSpeeds.Add(0, 60)
                pDesignSpeed.Comment = "This is a Straightway"

                ' Add returns the new entry so that its Comment can be set, and the same variable
                ' is then reused for the next station.
                pDesignSpeed = pAlignment.DesignSpeeds.Add(300, 40)
                pDesignSpeed.Comment = "Start of curve"

                pDesignSpeed = pAlignment.DesignSpeeds.Add(501, 70)
                pDesignSpeed.Comment = "End of Curve and Starting of Straightway"

                ' Make sure the use design speed property is turned on
                pAlignment.UseDesignSpeed = True

                ' A single commit saves all three entries and the UseDesignSpeed flag together; if
                ' any earlier step throws, none of them are kept.
                tr.Commit()
            Else
                ed.WriteMessage(vbCrLf + "Selected Entity was Not an Alignment! Try Again !")
            End If

        Catch ex As Exception
            ed.WriteMessage("Exception Message is  : " + ex.Message)

        Finally
            'Dispose the transaction
            tr.Dispose()
        End Try
    End Sub

End Class
