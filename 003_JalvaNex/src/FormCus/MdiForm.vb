' Lookup and closing helpers for the MDI child forms of a parent form, plus versions that search a
' ControlCollection. Children are matched by their Name property using a case-sensitive
' comparison, and the first match in collection order wins.
Namespace FormCus
Public Class MdiForm


    ''' <summary>
    ''' 指定した子フォームが開かれているかを検証する
    ''' </summary>
    ''' <param name="pParentFormObj">親フォームのオブジェクト</param>
    ''' <param name="pChildFormName">子フォーム名</param>
    ''' <returns>子フォームが開かれていればTrue、開かれていなければFalse</returns>
    Function ExistForm(ByVal pParentFormObj As System.Windows.Forms.Form, ByVal pChildFormName As String) As Boolean

        Dim wkExist As Boolean = False
        Dim forEachJoin As Object

        For Each forEachJoin In pParentFormObj.MdiChildren
            If pChildFormName = forEachJoin.Name Then
                wkExist = True
                Exit For
            End If
        Next forEachJoin
        Return wkExist

    End Function

    Function ExistControlsinForm(ByVal pParentFormObj As System.Windows.Forms.Control.ControlCollection, ByVal pChildFormName As String) As Boolean

        Dim wkExist As Boolean = False
        Dim forEachJoin As Object

        For Each forEachJoin In pParentFormObj
            If pChildFormName = forEachJoin.Name Then
                wkExist = True
                Exit For
            End If
        Next forEachJoin
        Return wkExist

    End Function
    ''' <summary>
    ''' Returns the first element whose TopLevel is True. If none is, the loop ends holding the last
    ''' element, and an empty collection gives Nothing. Every element must be a Form, or CType
    ''' throws.
    ''' </summary>
    Function GetActiveControlsChildForm(ByVal pParentFormObj As System.Windows.Forms.Control.ControlCollection) As System.Windows.Forms.Form
        Dim wkfrmRet As Form = Nothing
        Dim forEachFrm As Object
        For Each forEachFrm In pParentFormObj
            wkfrmRet = CType(forEachFrm, Form)
            If wkfrmRet.TopLevel = True Then
                Exit For
            End If
        Next forEachFrm
        Return wkfrmRet
    End Function
    ''' <summary>
    ''' Returns the active child, otherwise the last child, or Nothing when there are no children.
    ''' </summary>
    Function GetActiveChildForm(ByVal pParentFormObj As System.Windows.Forms.Form) As System.Windows.Forms.Form
        Dim wkfrmRet As Form = Nothing
        Dim forEachFrm As Object
        For Each forEachFrm In pParentFormObj.MdiChildren
            wkfrmRet = CType(forEachFrm, Form)
            ' Compared by reference; ActiveMdiChild is Nothing when no child is active, so nothing
            ' matches.
            If wkfrmRet Is pParentFormObj.ActiveMdiChild Then
                Exit For
            End If
        Next forEachFrm
        Return wkfrmRet
    End Function
    ''' <summary>
    ''' Returns the first child whose Name equals pChildFormName, or Nothing. The Else branch clears
    ''' the variable, so a miss on the last child does not return that child. With pActive True, the
    ''' found form is also activated.
    ''' </summary>
    Function GetChildForm(ByVal pParentFormObj As System.Windows.Forms.Form, _
                          ByVal pChildFormName As String, _
                          Optional ByVal pActive As Boolean = False) As System.Windows.Forms.Form
        Dim wkExist As Boolean = False
        Dim wkfrmRet As Form = Nothing
        Dim forEachFrm As Object

        For Each forEachFrm In pParentFormObj.MdiChildren
            wkfrmRet = CType(forEachFrm, Form)
            If pChildFormName = wkfrmRet.Name Then
                If pActive = True Then
                    wkfrmRet.Activate()
                End If
                Exit For
            Else
                wkfrmRet = Nothing
            End If
        Next forEachFrm
        Return wkfrmRet
    End Function

    ''' <summary>
    ''' The same search over a ControlCollection. Each element is cast to Form, so a control that is
    ''' not a Form throws.
    ''' </summary>
    Function GetControlsChildForm(ByVal pParentFormObj As System.Windows.Forms.Control.ControlCollection, _
                          ByVal pChildFormName As String, _
                          Optional ByVal pActive As Boolean = False) As System.Windows.Forms.Form
        Dim wkExist As Boolean = False
        Dim wkfrmRet As Form = Nothing
        Dim forEachFrm As Object

        For Each forEachFrm In pParentFormObj
            wkfrmRet = CType(forEachFrm, Form)
            If pChildFormName = wkfrmRet.Name Then
                If pActive = True Then
                    wkfrmRet.Activate()
                End If
                Exit For
            Else
                wkfrmRet = Nothing
            End If
        Next forEachFrm
        Return wkfrmRet
    End Function

    ''' <summary>
    ''' MDI Child の全クローズ
    ''' </summary>
    ''' <param name="pForm">（指定 クローズする　MDI Parent フォーム)</param>
    ''' <remarks></remarks>
    Sub CloseChildForm(ByVal pForm As System.Windows.Forms.Form)

        Dim oneFrm As Form
        ' MdiChildren returns an array built before the loop, so children leaving the parent as
        ' they close do not disturb the iteration. A child that cancels its closing stays open.
        For Each oneFrm In pForm.MdiChildren
            oneFrm.Close()
        Next oneFrm

    End Sub
End Class
End Namespace
