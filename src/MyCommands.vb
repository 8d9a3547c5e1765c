' Adds a Civil 3D command, STAOFF, that labels COGO points with their station and offset from a
' chosen alignment. When the class is loaded it saves the FILEDIA and OSMODE system variables, and
' it zeroes them on Initialize. Terminate puts the saved values back. The command first asks for a
' label style in a dialog and writes it into the document's alignment offset label settings. It
' then asks for one alignment and keeps asking for points. For each point it sends AutoLISP that
' builds the selection lists and runs ADDALIGNOFFXYLBL.
Imports System
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.Civil.Settings
Imports Autodesk.AECC.Interop.CCDefs
Imports System.Collections.Generic
Imports System.Convert


<Assembly: CommandClass(GetType(LABELAPP.MyCommands))>
<Assembly: ExtensionApplication(GetType(LABELAPP.MyCommands))>


Public Class MyCommands
    Implements IExtensionApplication

    ''' <summary>
    ''' Holds the FILEDIA value read in the constructor, so it reflects the value at the moment this
    ''' instance was created.
    ''' </summary>
    Public nFileDia As Integer
    Public nOsnap As Integer

    Sub New()
        nFileDia = Application.GetSystemVariable("FILEDIA")
        nOsnap = Application.GetSystemVariable("OSMODE")
    End Sub

    ''' <summary>
    ''' Zeroing FILEDIA stops file dialogs from appearing, and zeroing OSMODE keeps running object
    ''' snaps from moving the coordinates that are sent to commands.
    ''' </summary>
    Sub Initialize() Implements IExtensionApplication.Initialize
        Application.SetSystemVariable("FILEDIA", 0)
        Application.SetSystemVariable("OSMODE", 0)
    End Sub

    Sub Terminate() Implements IExtensionApplication.Terminate
        Application.SetSystemVariable("FILEDIA", nFileDia)
        Application.SetSystemVariable("OSMODE", nOsnap)
    End Sub

    <CommandMethod("STAOFF", CommandFlags.Session)> _
    Public Sub StationOffset()
        Dim acCurDb As Database
        Dim CivDoc As IAeccDocument
        Dim LabelForm As New LabelSelect
        ' The COM document is used for two things: setting the label style and sending the LISP
        ' strings.
        CivDoc = New Civil3dConnect().ConnectCivDoc
        acCurDb = HostApplicationServices.WorkingDatabase
        Dim cx As Double
        Dim cy As Double
        Dim cz As Double
        Dim ax As Double
        Dim ay As Double
        Dim az As Double
        Dim px As Double
        Dim py As Double
        Dim pz As Double
        Dim handalign As String
        Dim handpoint As String
        Dim looper As Boolean = True
        ' Only OK and Cancel are handled, so any other result falls straight through to the
        ' restore lines.
        Select Case Application.ShowModalDialog(LabelForm)
            Case DialogResult.OK
                If LabelForm.lstLabels.SelectedItems.Count = 0 Then
                    MsgBox("Label Style must be selected.")
                    Exit Sub
                End If
                LabelForm.Hide()
                ' The label style is stored by the name shown in the selected list entry, and
                ' ADDALIGNOFFXYLBL then uses it.
                CivDoc.Settings.AlignmentCommandsSettings.AddAlignOffXYLblSettings.StyleSettings.StationOffsetLabelStyle.Value = LabelForm.lstLabels.SelectedItem.ToString
                Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                Dim peo As PromptEntityOptions = New PromptEntityOptions("Select an Alignment object or <exit>: ")
                With peo
                    ' With AllowNone set, pressing Enter returns a None status instead of OK, and
                    ' the check below treats that as exit.
                    .AllowNone = True
                    .AllowObjectOnLockedLayer = True
                    .SetRejectMessage(vbLf + "Object Selected is not an alignment: ")
                    ' Passing True makes it an exact match, so only the Alignment class itself is
                    ' accepted.
                    .AddAllowedClass(GetType(Autodesk.Civil.Land.DatabaseServices.Alignment), True)
                End With
                Dim r As PromptEntityResult = ed.GetEntity(peo)
                If Not r.Status = PromptStatus.OK Then Exit Sub
                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                    Try
                        Dim alg As Autodesk.Civil.Land.DatabaseServices.Alignment
                        alg = acTrans.GetObject(r.ObjectId, OpenMode.ForRead)
                        cx = r.PickedPoint.X
                        cy = r.PickedPoint.Y
                        cz = r.PickedPoint.Z
                        ' The handle is kept as a string so that LISP can turn it back into an
                        ' entity name with handent.
                        handalign = alg.Handle.ToString
                    Catch
                    End Try
                End Using
                ' Each pass places one label. The loop only ends through Exit Sub, when the point
                ' prompt returns anything other than OK.
                While looper
                    Dim peo2 As PromptEntityOptions = New PromptEntityOptions("Select a Cogopoint object or <exit>: ")
                    With peo2

                        .SetRejectMessage(vbLf + "Object Selected is not cogopoint: ")
                        .AddAllowedClass(GetType(Autodesk.Civil.Land.DatabaseServices.PointEntity), True)
                    End With
                    Dim r2 As PromptEntityResult = ed.GetEntity(peo2)
                    If Not r2.Status = PromptStatus.OK Then
                        looper = False
                        Exit Sub
                    End If
                    Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                        Try
                            Dim pnt As Autodesk.Civil.Land.DatabaseServices.PointEntity
                            pnt = acTrans.GetObject(r2.ObjectId, OpenMode.ForRead)
                            handpoint = pnt.Handle.ToString
                            px = r2.PickedPoint.X
                            py = r2.PickedPoint.Y
                            pz = r2.PickedPoint.Z
                            ax = pnt.Location.X
                            ay = pnt.Location.Y
                            az = pnt.Location.Z
                            ' Using Invariant formatting always writes numbers with a period, for
                            ' example 1234.5 and never 1234,5, so AutoLISP can parse them under
                            ' any culture. The list pairs an entity with its pick point, the form
                            ' a command expects for object selection.
                            CivDoc.SendCommand(FormattableString.Invariant($"(setq enal (list (handent ""{handalign}"") (list {cx} {cy} {cz})))") & vbCr)
                            ' The label is anchored at the point's own location rather than at the
                            ' spot where it was picked.
                            CivDoc.SendCommand(FormattableString.Invariant($"(setq pt (list {ax} {ay} {az}))"))
                            CivDoc.SendCommand(FormattableString.Invariant($"(setq enpt (list (handent ""{handpoint}"") (list {px} {py} {pz})))") & vbCr)
                            ' Runs the label command using the three lists set just before it, in
                            ' the order alignment, location, point.
                            CivDoc.SendCommand("(command ""ADDALIGNOFFXYLBL"" enal pt enpt"""")" & vbCr)
                        Catch
                        End Try
                    End Using
                End While
            Case DialogResult.Cancel
                LabelForm.Hide()
        End Select
        ' Only reached when the dialog result is not OK, because every OK path leaves earlier
        ' through Exit Sub.
        Application.SetSystemVariable("FILEDIA", nFileDia)
        Application.SetSystemVariable("OSMODE", nOsnap)
    End Sub


End Class
