' Relays a set of events from the control's vertical and horizontal scroll bars to the control's
' own ScrollBar_ events, adding an HV value that tells which bar raised them. Each handler works
' out the orientation from the sender's runtime type name and then raises the matching event with
' the original sender and arguments. Some handlers first or afterwards pass the event to the
' helper objects FocusingA, MouseA or DrawingA, or update Drawing.IsMouseOnScrollbar and LabelTip.
' The order of those calls relative to RaiseEvent decides which state subscribers see. Key down
' and key up are marked suppressed after subscribers have run.
Partial Public Class RaltaLia
    Inherits UserControl

    '描画

    'マウス

    'フォーカス

#Region "スクロールバー"

    Private Sub OnScrollBar1_Disposed(sender As Object, e As System.EventArgs) Handles VScrollBar1.Disposed, HScrollBar1.Disposed

        Dim hv As HV
        ' Orientation is chosen by comparing the exact runtime type name, so only instances of
        ' VScrollBar and HScrollBar themselves match. A derived scroll bar type or any other
        ' sender falls to Case Else, and hv keeps the default (zero) value of HV. The same mapping
        ' is repeated in every handler below.
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        ' Subscribers receive the sender and arguments unchanged, plus the orientation.
        RaiseEvent ScrollBar_Disposed(sender, e, hv)

    End Sub

    Private Sub OnScrollBar1_EnabledChanged(sender As Object, e As System.EventArgs) Handles VScrollBar1.EnabledChanged, HScrollBar1.EnabledChanged

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        RaiseEvent ScrollBar_EnabledChanged(sender, e, hv)

    End Sub

    Private Sub OnScrollBar1_GotFocus(sender As Object, e As System.EventArgs) Handles VScrollBar1.GotFocus, HScrollBar1.GotFocus

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        RaiseEvent ScrollBar_GotFocus(sender, e, hv)

    End Sub

    ''' <summary>
    ''' Invalidated fires on every repaint request of either bar, so subscribers to
    ''' ScrollBar_Invalidated run often.
    ''' </summary>
    Private Sub OnScrollBar1_Invalidated(sender As Object, e As System.Windows.Forms.InvalidateEventArgs) Handles VScrollBar1.Invalidated, HScrollBar1.Invalidated

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        RaiseEvent ScrollBar_Invalidated(sender, e, hv)

    End Sub

    Private Sub OnScrollBar1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles VScrollBar1.KeyDown, HScrollBar1.KeyDown

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        ' The focus helper sees the key before subscribers, so anything it sets on e is already
        ' visible to them.
        FocusingA.KeyDown(sender, e)
        RaiseEvent ScrollBar_KeyDown(sender, e, hv)
        ' Set after subscribers run, so they see the flag as it arrived. In Windows Forms setting
        ' it also sets Handled, which keeps the key message from the scroll bar's default
        ' processing.
        e.SuppressKeyPress = True

    End Sub

    Private Sub OnScrollBar1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles VScrollBar1.KeyPress, HScrollBar1.KeyPress

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        ' Unlike KeyDown, subscribers see the key press before the focus helper handles it.
        RaiseEvent ScrollBar_KeyPress(sender, e, hv)

        FocusingA.KeyPress(sender, e)

    End Sub

    Private Sub OnScrollBar1_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles VScrollBar1.KeyUp, HScrollBar1.KeyUp

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        RaiseEvent ScrollBar_KeyUp(sender, e, hv)
        ' Same flag as in KeyDown, applied after subscribers have seen the release.
        e.SuppressKeyPress = True

    End Sub

    Private Sub OnScrollBar1_Leave(sender As Object, e As System.EventArgs) Handles VScrollBar1.Leave, HScrollBar1.Leave

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        RaiseEvent ScrollBar_Leave(sender, e, hv)

    End Sub

    Private Sub OnScrollBar1_LostFocus(sender As Object, e As System.EventArgs) Handles VScrollBar1.LostFocus, HScrollBar1.LostFocus

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        RaiseEvent ScrollBar_LostFocus(sender, e, hv)

    End Sub

    Private Sub OnScrollBar1_MouseCaptureChanged(sender As Object, e As System.EventArgs) Handles VScrollBar1.MouseCaptureChanged, HScrollBar1.MouseCaptureChanged

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        ' Internal mouse handling runs before subscribers are told that capture changed.
        MouseA.ScrollBar1_MouseCaptureChanged(sender, e, hv)

        RaiseEvent ScrollBar_MouseCaptureChanged(sender, e, hv)

    End Sub

    Private Sub OnScrollBar1_MouseEnter(sender As Object, e As System.EventArgs) Handles VScrollBar1.MouseEnter, HScrollBar1.MouseEnter

        ' Set first so MouseA and the subscribers already see the pointer as over a scroll bar;
        ' the MouseLeave handler clears it again.
        Drawing.IsMouseOnScrollbar = True

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        MouseA.ScrollBar1_MouseEnter(sender, e, hv)

        RaiseEvent ScrollBar_MouseEnter(sender, e, hv)

    End Sub

    Private Sub OnScrollBar1_MouseHover(sender As Object, e As System.EventArgs) Handles VScrollBar1.MouseHover, HScrollBar1.MouseHover

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        RaiseEvent ScrollBar_MouseHover(sender, e, hv)

    End Sub

    Private Sub OnScrollBar1_MouseLeave(sender As Object, e As System.EventArgs) Handles VScrollBar1.MouseLeave, HScrollBar1.MouseLeave

        ' Cleared before anything else, whichever bar is left.
        Drawing.IsMouseOnScrollbar = False

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
                ' The tip label is hidden only when leaving the vertical bar; leaving the
                ' horizontal bar leaves it as it is.
                LabelTip.Hide()
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        RaiseEvent ScrollBar_MouseLeave(sender, e, hv)

        ' Runs after subscribers, the reverse of the order in MouseEnter, and is given no
        ' orientation.
        MouseA.ScrollBar1_MouseLeave(sender, e)

    End Sub

    Private Sub OnScrollBar1_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles VScrollBar1.MouseWheel, HScrollBar1.MouseWheel

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        ' Only relayed; the wheel delta in e is not used here.
        RaiseEvent ScrollBar_MouseWheel(sender, e, hv)

    End Sub

    Private Sub OnScrollBar1_PreviewKeyDown(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles VScrollBar1.PreviewKeyDown, HScrollBar1.PreviewKeyDown

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        ' PreviewKeyDown comes before KeyDown, so subscribers see the key before the focus helper
        ' does and before the suppression set in KeyDown.
        RaiseEvent ScrollBar_PreviewKeyDown(sender, e, hv)

    End Sub

    Private Sub OnScrollBar1_Scroll(sender As Object, e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll, HScrollBar1.Scroll

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        ' Internal scroll handling runs before subscribers, using the ScrollEventArgs that carry
        ' the scroll type and the new value.
        DrawingA.ScrollBar1_Scroll(sender, e, hv)

        RaiseEvent ScrollBar_Scroll(sender, e, hv)

    End Sub

    Private Sub OnScrollBar1_VisibleChanged(sender As Object, e As System.EventArgs) Handles VScrollBar1.VisibleChanged, HScrollBar1.VisibleChanged

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        RaiseEvent ScrollBar_VisibleChanged(sender, e, hv)

    End Sub

    Private Sub OnScrollBar1_ValueChanged(sender As Object, e As System.EventArgs) Handles VScrollBar1.ValueChanged, HScrollBar1.ValueChanged

        Dim hv As HV
        Select Case sender.GetType.Name
            Case "VScrollBar"
                hv = HV.Vertical
            Case "HScrollBar"
                hv = HV.Horizontal
            Case Else
        End Select

        ' ValueChanged also fires when Value is set from code, whereas Scroll fires only for user
        ' scrolling, and only the Scroll handler passes the event to DrawingA.
        RaiseEvent ScrollBar_ValueChanged(sender, e, hv)

    End Sub

#End Region


#Region "エディター用のキー押下イベント"

#End Region

End Class
