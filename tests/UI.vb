<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Drives the forms as a user would: types into cells and answers the windows that open.</summary>
Module UI
    ''' <summary>Points the program at a master data file: by default the one shipped beside it.</summary>
    Sub mUseData(Optional ByVal strFile As String = "MasterData.xml")
        BussinessTier.MasterData.FilePath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strFile)
        BussinessTier.MasterData.mReload()
    End Sub

    ''' <summary>Opens a form as Sub Main does, on the shipped master data.</summary>
    Function mOpen(Of T As {Form, New})() As T
        mUseData()
        ' A modal window that no test answers is closed on the guard's second look, so that a fault fails its test instead of hanging it.
        Dim lstSeen As New List(Of Form)
        Dim tmrGuard As New Timer With {.Interval = 2000}
        AddHandler tmrGuard.Tick, Sub()
                                      Dim lstModal As List(Of Form) = Application.OpenForms.Cast(Of Form).Where(Function(objForm) objForm.Modal).ToList
                                      lstModal.Intersect(lstSeen).ToList.ForEach(Sub(objForm) objForm.Close())
                                      lstSeen = lstModal
                                  End Sub
        tmrGuard.Start()
        Dim frm As New T
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    ''' <summary>Types strText into a cell and leaves it.</summary>
    Sub mType(ByVal grd As DataGridView, ByVal strCol As String, ByVal strText As String, Optional ByVal intRow As Integer = 0)
        grd.CurrentCell = grd.Rows(intRow).Cells(strCol)
        grd.BeginEdit(True)
        grd.EditingControl.Text = strText
        grd.EndEdit()
        Application.DoEvents()
    End Sub

    Function mCell(ByVal grd As DataGridView, ByVal strCol As String, Optional ByVal intRow As Integer = 0) As String
        Return grd.Rows(intRow).Cells(strCol).Value & String.Empty
    End Function

    ''' <summary>The cells of one row, joined by "|".</summary>
    Function mCells(ByVal grd As DataGridView, ByVal intRow As Integer, ByVal ParamArray arrCol() As String) As String
        Return String.Join("|", arrCol.Select(Function(strCol) mCell(grd, strCol, intRow)))
    End Function

    ''' <summary>Answers the next modal window (a choice dialog or a message box) once it shows.</summary>
    Sub mAnswer(ByVal actAnswer As Action(Of Form))
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 Dim frm As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(objForm) objForm.Modal AndAlso objForm.Visible)
                                 If frm Is Nothing Then Exit Sub
                                 tmr.Stop()
                                 actAnswer(frm)
                             End Sub
        tmr.Start()
    End Sub

    ''' <summary>Picks the item that starts with strID in the next choice dialog, or closes it without a pick when strID is Nothing;
    ''' returns the dialog's items as listed.</summary>
    Function mChoose(ByVal strID As String) As List(Of String)
        Dim lstItem As New List(Of String)
        mAnswer(Sub(frm)
                    Dim dlg As frmChoice = frm
                    lstItem.AddRange(dlg.lstChoice.Items.Cast(Of String))
                    lstItem.Insert(0, dlg.GetType.Name & ": " & dlg.lstChoice.SelectedItem)
                    If strID Is Nothing Then
                        dlg.btnCancel.PerformClick()
                    Else
                        dlg.lstChoice.SelectedIndex = dlg.lstChoice.FindString(strID)
                        dlg.btnOK.PerformClick()
                    End If
                End Sub)
        Return lstItem
    End Function

    ''' <summary>Closes the next message box with OK; returns its title, once it has shown.</summary>
    Function mAcknowledge() As Func(Of String)
        Dim strTitle As String = Nothing
        mAnswer(Sub(frm)
                    strTitle = frm.Text
                    frm.Close()
                End Sub)
        Return Function() strTitle
    End Function
End Module
