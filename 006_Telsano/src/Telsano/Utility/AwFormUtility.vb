' Static Windows Forms helpers that bring a form to the front restored from minimized, and that
' count, collect or close either the forms owned by a form or the MDI children of a container.
' Every lookup matches forms by their Name property alone, optionally also requiring an equal Tag;
' the form's type is not examined. Each array getter first calls the counting overload with the
' same arguments to size its array, then scans the collection again to fill it, so the two scans
' must use identical criteria. The close helpers judge success by re-reading the collection after
' asking each form to close.
Namespace Telsano.Utility

    ''' <summary>
    ''' Telsanoフォームユーティリティ
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AwFormUtility

#Region "アクティブ処理"
        ''' <summary>
        ''' フォームをアクティブにして、標準の表示状態に戻す。
        ''' </summary>
        ''' <param name="target"></param>
        ''' <remarks></remarks>
        Public Shared Sub ActivateWithStateNormal(ByVal target As Form)

            ' Activate alone leaves a minimized window minimized, so the window state is checked
            ' and restored afterwards.
            target.Activate()

            ' Only the minimized state is changed; a maximized form keeps its maximized state.
            If target.WindowState = FormWindowState.Minimized Then
                'Windowが最小化されていた場合には、元に戻す。
                target.WindowState = FormWindowState.Normal
            End If

        End Sub

#End Region

#Region "オーナーから"
        ''' <summary>
        ''' 指定された名称またはその派生クラスのOwnedFormsの数を返す。
        ''' </summary>
        ''' <param name="owner">オーナーフォーム</param>
        ''' <param name="targetName">対象フォーム名</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetTargetOwnedFormsCount(ByVal owner As Form _
                                                        , ByVal targetName As String) As Integer

            Dim frm As Form

            Dim count As Integer = 0
            ' Name is compared exactly with targetName, so two forms with the same Name both count
            ' even if they are different classes.
            For Each frm In owner.OwnedForms

                If frm.Name = targetName Then
                    count = count + 1
                End If

            Next

            Return count

        End Function

        ''' <summary>
        ''' 指定されたタグを持つ、名称またはその派生クラスのOwnedFormsの数を返す。
        ''' </summary>
        ''' <param name="owner">オーナーフォーム</param>
        ''' <param name="targetName">対象フォーム名</param>
        ''' <param name="targetTag">対象フォームタグ</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetTargetOwnedFormsCount(ByVal owner As Form _
                                                        , ByVal targetName As String _
                                                        , ByVal targetTag As Object) As Integer

            Dim frm As Form

            Dim count As Integer = 0
            For Each frm In owner.OwnedForms

                ' Object.Equals treats two Nothing tags as equal, so a Nothing targetTag matches
                ' forms without a Tag; boxed values compare by value and type, e.g. a Tag of
                ' Integer 3 matches targetTag 3 but not 3L.
                If frm.Name = targetName _
                        AndAlso Object.Equals(frm.Tag, targetTag) Then

                    count = count + 1
                End If

            Next

            Return count

        End Function

        ''' <summary>
        ''' 指定された名称またはその派生クラスのOwnedFormsの配列を返す。
        ''' </summary>
        ''' <param name="owner">オーナーフォーム</param>
        ''' <param name="targetName">対象フォーム名</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetTargetOwnedForms(ByVal owner As Form _
                                                    , ByVal targetName As String) As Form()

            Dim frm As Form

            Dim forms As Form() = Nothing

            ' The count sizes the array exactly; e.g. 3 matching forms give ReDim forms(2),
            ' indices 0 to 2.
            Dim formsLen As Integer = GetTargetOwnedFormsCount(owner, targetName)
            If 0 < formsLen Then
                ReDim forms(formsLen - 1)
            Else
                ' No match yields Nothing rather than an empty array, so callers must test for
                ' Nothing before reading Length.
                Return Nothing
            End If

            Dim idx As Integer = 0
            ' This test must stay identical to the one in the counting overload; if it accepted
            ' more forms, idx would run past the array end, and if it accepted fewer, trailing
            ' slots would remain Nothing.
            For Each frm In owner.OwnedForms

                If frm.Name = targetName Then

                    forms(idx) = frm
                    idx = idx + 1

                End If

            Next

            Return forms

        End Function

        ''' <summary>
        ''' 指定されたタグを持つ、名称またはその派生クラスのOwnedFormsの配列を返す。
        ''' </summary>
        ''' <param name="owner">オーナーフォーム</param>
        ''' <param name="targetName">対象フォーム名</param>
        ''' <param name="targetTag">対象フォームタグ</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetTargetOwnedForms(ByVal owner As Form _
                                                   , ByVal targetName As String _
                                                   , ByVal targetTag As Object) As Form()
            Dim frm As Form
            Dim forms As Form() = Nothing

            ' Sized by the tag-aware count, so the filling loop below must also check both Name
            ' and Tag.
            Dim formsLen As Integer = GetTargetOwnedFormsCount(owner, targetName, targetTag)
            If 0 < formsLen Then
                ReDim forms(formsLen - 1)
            Else
                Return Nothing
            End If

            Dim idx As Integer = 0
            For Each frm In owner.OwnedForms

                If frm.Name = targetName _
                        AndAlso Object.Equals(frm.Tag, targetTag) Then

                    forms(idx) = frm
                    idx = idx + 1

                End If

            Next

            Return forms

        End Function

        ''' <summary>
        ''' オーナーのすべてのOwnedFormsをクローズする。
        ''' </summary>
        ''' <param name="owner"></param>
        ''' <returns>すべてのOwnedFormsがクローズされた場合にTrueが返される。</returns>
        ''' <remarks></remarks>
        Public Shared Function CloseOwnedForms(ByVal owner As Form) As Boolean

            Dim frm As Form

            Dim result As Boolean = False

            ' A form whose closing is cancelled, for example by a FormClosing handler, stays in
            ' OwnedForms.
            For Each frm In owner.OwnedForms
                frm.Close()
            Next

            ' With three owned forms of which one cancels closing, this returns False; an owner
            ' with no owned forms returns True.
            If owner.OwnedForms.Length = 0 Then
                'すべてのOwnedFormsがクローズしたときのみTrue
                result = True
            End If

            Return result

        End Function
#End Region

#Region "MDIコンテナーから"
        ''' <summary>
        ''' 指定された名称またはその派生クラスのMdiChildrenの数を返す。
        ''' </summary>
        ''' <param name="mdiContainer">MDIコンテナーフォーム</param>
        ''' <param name="targetName">対象フォーム名</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetTargetMdiChildrenCount(ByVal mdiContainer As Form _
                                                         , ByVal targetName As String) As Integer

            Dim frm As Form

            Dim count As Integer = 0
            ' Same Name-only matching as the owned-form count, applied to the container's MDI
            ' children.
            For Each frm In mdiContainer.MdiChildren

                If frm.Name = targetName Then
                    count = count + 1
                End If

            Next

            Return count

        End Function

        ''' <summary>
        ''' 指定されたタグを持つ、名称またはその派生クラスのMdiChildrenの数を返す。
        ''' </summary>
        ''' <param name="mdiContainer">MDIコンテナーフォーム</param>
        ''' <param name="targetName">対象フォーム名</param>
        ''' <param name="targetTag">対象フォームタグ</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetTargetMdiChildrenCount(ByVal mdiContainer As Form _
                                                         , ByVal targetName As String _
                                                         , ByVal targetTag As Object) As Integer

            Dim frm As Form

            Dim count As Integer = 0
            For Each frm In mdiContainer.MdiChildren

                If frm.Name = targetName _
                        AndAlso Object.Equals(frm.Tag, targetTag) Then

                    count = count + 1
                End If

            Next

            Return count

        End Function

        ''' <summary>
        ''' 指定された名称またはその派生クラスのMdiChildrenの配列を返す。
        ''' </summary>
        ''' <param name="mdiContainer">MDIコンテナーフォーム</param>
        ''' <param name="targetName">対象フォーム名</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetTargetMdiChildren(ByVal mdiContainer As Form _
                                                    , ByVal targetName As String) As Form()

            Dim frm As Form

            Dim forms As Form() = Nothing

            ' The returned array has exactly as many slots as the count reports, or the method
            ' returns Nothing when that count is zero.
            Dim formsLen As Integer = GetTargetMdiChildrenCount(mdiContainer, targetName)
            If 0 < formsLen Then
                ReDim forms(formsLen - 1)
            Else
                Return Nothing
            End If

            Dim idx As Integer = 0
            ' Must apply the same Name test as GetTargetMdiChildrenCount so that idx stays within
            ' the array.
            For Each frm In mdiContainer.MdiChildren

                If frm.Name = targetName Then

                    forms(idx) = frm
                    idx = idx + 1

                End If

            Next

            Return forms

        End Function

        ''' <summary>
        ''' 指定されたタグを持つ、名称またはその派生クラスのMdiChildrenの配列を返す。
        ''' </summary>
        ''' <param name="mdiContainer">MDIコンテナーフォーム</param>
        ''' <param name="targetName">対象フォーム名</param>
        ''' <param name="targetTag">対象フォームタグ</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetTargetMdiChildren(ByVal mdiContainer As Form _
                                                    , ByVal targetName As String _
                                                    , ByVal targetTag As Object) As Form()

            Dim frm As Form
            Dim forms As Form() = Nothing

            Dim formsLen As Integer = GetTargetMdiChildrenCount(mdiContainer, targetName, targetTag)
            If 0 < formsLen Then
                ReDim forms(formsLen - 1)
            Else
                Return Nothing
            End If

            Dim idx As Integer = 0
            ' Both Name and Tag are checked here, matching the tag-aware count that sized the
            ' array.
            For Each frm In mdiContainer.MdiChildren

                If frm.Name = targetName _
                        AndAlso Object.Equals(frm.Tag, targetTag) Then

                    forms(idx) = frm
                    idx = idx + 1

                End If

            Next

            Return forms

        End Function

        ''' <summary>
        ''' MDIコンテナーのすべてのMDI子フォームをクローズする。
        ''' </summary>
        ''' <param name="mdiContainer"></param>
        ''' <returns>すべてのMdiChildrenがクローズされた場合にTrueが返される。</returns>
        ''' <remarks></remarks>
        Public Shared Function CloseMdiChildren(ByVal mdiContainer As Form) As Boolean

            Dim frm As Form

            Dim result As Boolean = False

            ' Children that cancel closing remain in MdiChildren and make the result False.
            For Each frm In mdiContainer.MdiChildren
                frm.Close()
            Next

            ' The collection is re-read after closing, so an empty container also returns True.
            If mdiContainer.MdiChildren.Length = 0 Then
                'すべてのMdiChildrenがクローズしたときのみTrue
                result = True
            End If

            Return result

        End Function

#End Region

        ''' <summary>
        ''' All members are Shared; the private constructor keeps the class from being instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

    End Class

End Namespace
