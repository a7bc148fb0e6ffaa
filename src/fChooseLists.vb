''' <summary>
''' Per-folder counterpart of fChooseCommonLists: the lists already configured for the folder
''' being mapped (objGlobalSettings.objConfiguredLists), or a new one. Sub Main reads the choice
''' from SelectedRegistryKey; the form is hidden, not closed.
''' </summary>
Public Class fChooseLists

    ''' <summary>
    ''' The folder's name, shown on the form; set by Sub Main before ShowDialog.
    ''' </summary>
    Public strFolder As String = ""

    ''' <summary>
    ''' objConfiguredLists is Nothing when no root folder path was given, and then the list stays
    ''' empty and only the new option is offered.
    ''' </summary>
    Private Sub fChooseLists_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

1:      txtFolder.Text = strFolder

2:      If objGlobalSettings.objConfiguredLists Is Nothing Then
3:          lvLists.Items.Clear()
        Else
4:          objGlobalSettings.objConfiguredLists.ToListView(lvLists)
        End If

5:      If lvLists.Items.Count > 0 Then
6:          optExisting.Checked = True
        Else
7:          optNew.Checked = True
8:          optExisting.Enabled = False
        End If

        Exit Sub
ErrorHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fChooseLists_Load")
    End Sub

    Private Sub optExisting_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optExisting.CheckedChanged
        lvLists.Enabled = True
        lblWarning.Text = ""
        lblWarning.Visible = True
    End Sub

    Private Sub optNew_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNew.CheckedChanged
        lvLists.Enabled = False
        lblWarning.Visible = False
    End Sub

    ''' <summary>
    ''' "NEW" marks a new mapping; otherwise the selected row's Tag (site/list) is the key. With no
    ''' row selected, only the warning is shown and the form stays open.
    ''' </summary>
    Private Sub OpenSelectedMapping()
        On Error GoTo ErrorHandler

1:      If optNew.Checked = True Then
2:          SelectedRegistryKey = "NEW"
3:          Me.Hide()
        ElseIf optExisting.Checked = True Then
4:          If lvLists.SelectedItems.Count > 0 Then
5:              SelectedRegistryKey = lvLists.SelectedItems(0).Tag
6:              Me.Hide()
            Else
7:              lblWarning.Text = "Please select a configured list from the list box to continue with Mapping Fields!"
            End If
        End If

        Exit Sub
ErrorHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fChooseLists.OpenSelectedMapping")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        OpenSelectedMapping()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' An empty key tells the caller nothing was chosen.
        SelectedRegistryKey = ""
        Me.Hide()
    End Sub

    Private Sub lvLists_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvLists.DoubleClick
        OpenSelectedMapping()
    End Sub

End Class
