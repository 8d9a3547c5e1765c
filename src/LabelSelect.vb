''' <summary>
''' STAOFF's dialog: the drawing's station offset label styles, one of which is chosen.
''' </summary>
Public Class LabelSelect
    Inherits Form

    Friend lstLabels As New ListBox With {.Dock = DockStyle.Fill}

    Sub New()
        Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}
        Text = "Station Offset Label Style"
        Controls.AddRange({lstLabels, btnOK, btnCancel})
        lstLabels.Items.AddRange(New Civil3dConnect().ConnectCivDoc().StationOffsetLabelStyles.ToArray())
    End Sub

End Class
