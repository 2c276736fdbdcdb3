' Places four draggable handles over an image and keeps them in step with four Point properties of
' a TiltEffect applied to that image. The points are stored as fractions of Grid1's size, so 0 is
' the left or top edge and 1 is the right or bottom edge. Dragging a handle rewrites all four
' points. Resizing the grid does the opposite and moves the handles back onto the stored
' fractions. Each button hides the handles and starts endless, self-reversing animations that move
' each point from a corner of the unit square toward its own target.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.Windows.Automation.Peers
Imports System.Windows.Media

Partial Public Class Window1
    ''' <summary>
    ''' The single effect instance shared by the image, the drag handlers, the resize handler and
    ''' the buttons. It stays Nothing until Loaded runs, which is why Grid1_SizeChanged checks it.
    ''' </summary>
    Public Eff As TiltEffect

    '*******************************************************
    Private Sub Window1_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' Created here rather than at declaration, so every handler that reads Eff depends on
        ' Loaded having run first.
        Eff = New TiltEffect

        ' The picture is read from a file named 1.jpg beside the application's executable. It is
        ' built as an absolute Uri from the install folder, so the current working directory does
        ' not matter.
        ImgEff.Source = New BitmapImage(New Uri(My.Application.Info.DirectoryPath & "\1.jpg"))
        ImgEff.Effect = Eff

        ' Alpha 150 of 255 makes the light blue background partly transparent.
        Grid1.Background = New SolidColorBrush(Color.FromArgb(150, 200, 220, 255))

    End Sub

    '*******************************************************
    Sub HideBorders()
        ' Collapsed rather than Hidden, so the handles also stop taking part in layout and hit
        ' testing.
        Border1.Visibility = Windows.Visibility.Collapsed
        Border2.Visibility = Windows.Visibility.Collapsed
        Border3.Visibility = Windows.Visibility.Collapsed
        Border4.Visibility = Windows.Visibility.Collapsed
    End Sub

    '*******************************************************
    Private Sub Border1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Border1.MouseDown, Border2.MouseDown, Border3.MouseDown, Border4.MouseDown
        ' Only the left button starts a drag. Capturing the mouse keeps MouseMove coming to this
        ' border even when a fast drag leaves its bounds. Marking the event handled stops it from
        ' bubbling up to Grid1 and the window.
        If e.ChangedButton <> Input.MouseButton.Left Then Exit Sub
        CType(sender, Border).CaptureMouse()
        e.Handled = True
    End Sub

    '*******************************************************
    Private Sub Border1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Border1.MouseMove, Border2.MouseMove, Border3.MouseMove, Border4.MouseMove

        ' Moves only while the left button is down and this particular border holds the capture
        ' taken in MouseDown. This keeps a plain hover over a handle from moving it.
        If Not (e.LeftButton = Input.MouseButtonState.Pressed And CType(sender, Border).IsMouseCaptured) Then Exit Sub

        Dim pt = e.GetPosition(CType(sender, Border))
        ' The pointer position relative to the border is added to its current margin, less 5, so
        ' the spot 5 units right and down from the handle's corner lands under the pointer. For
        ' example, a left margin of 100 with the pointer at x=8 inside the border gives a new left
        ' margin of 103, and 103+5 = 108 is where the pointer is.
        Dim pt2 = New Point(CType(sender, Border).Margin.Left + pt.X - 5, CType(sender, Border).Margin.Top + pt.Y - 5)
        CType(sender, Border).Margin = New Thickness(pt2.X, pt2.Y, 1, 1)

        ' All four points are recomputed from the handles' margins, not just the one being
        ' dragged. Adding 5 back converts a margin to the handle's centre, and dividing by the
        ' grid size turns it into a fraction. For example, a left margin of 195 in a 400-wide grid
        ' gives (195+5)/400 = 0.5. While a button's animation holds a property, its output takes
        ' precedence over these local values.
        Eff.SetValue(TiltEffect.Pt1Property, New Point((Border1.Margin.Left + 5) / Grid1.ActualWidth, (Border1.Margin.Top + 5) / Grid1.ActualHeight))
        Eff.SetValue(TiltEffect.Pt2Property, New Point((Border2.Margin.Left + 5) / Grid1.ActualWidth, (Border2.Margin.Top + 5) / Grid1.ActualHeight))
        Eff.SetValue(TiltEffect.Pt3Property, New Point((Border3.Margin.Left + 5) / Grid1.ActualWidth, (Border3.Margin.Top + 5) / Grid1.ActualHeight))
        Eff.SetValue(TiltEffect.Pt4Property, New Point((Border4.Margin.Left + 5) / Grid1.ActualWidth, (Border4.Margin.Top + 5) / Grid1.ActualHeight))

        e.Handled = True
    End Sub

    '*******************************************************
    Private Sub Border1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Border1.MouseUp, Border2.MouseUp, Border3.MouseUp, Border4.MouseUp
        ' Ends the drag started in MouseDown. Releasing capture makes IsMouseCaptured false, so
        ' later MouseMove events are ignored until the next left press.
        If e.ChangedButton <> Input.MouseButton.Left Then Exit Sub
        CType(sender, Border).ReleaseMouseCapture()
        e.Handled = True
    End Sub

    '*******************************************************
    Private Sub Grid1_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Grid1.SizeChanged
        ' SizeChanged can be raised before Loaded has created Eff, so the handler does nothing
        ' until the effect exists.
        If Eff Is Nothing Then Exit Sub

        Dim pt As Point
        ' GetValue returns the effective value, which is the animated one while a button's
        ' animation runs. It comes back as Object and is converted to Point on assignment. For
        ' example, a width of 400 and pt.X = 0.5 place the handle at 400*0.5-5 = 195.
        pt = Eff.GetValue(TiltEffect.Pt1Property)
        ' The stored fraction is scaled by the new size so the handle follows the image when the
        ' window is resized, less 5 so that the handle's centre lies on the point, as in MouseMove.
        Border1.Margin = New Thickness(Grid1.ActualWidth * pt.X - 5, Grid1.ActualHeight * pt.Y - 5, 0, 0)

        pt = Eff.GetValue(TiltEffect.Pt2Property)
        Border2.Margin = New Thickness(Grid1.ActualWidth * pt.X - 5, Grid1.ActualHeight * pt.Y - 5, 0, 0)

        pt = Eff.GetValue(TiltEffect.Pt3Property)
        Border3.Margin = New Thickness(Grid1.ActualWidth * pt.X - 5, Grid1.ActualHeight * pt.Y - 5, 0, 0)

        pt = Eff.GetValue(TiltEffect.Pt4Property)
        Border4.Margin = New Thickness(Grid1.ActualWidth * pt.X - 5, Grid1.ActualHeight * pt.Y - 5, 0, 0)

    End Sub

    '*******************************************************
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button2.Click
        ' The handles are hidden because the animations now drive the points, and the handles
        ' would no longer sit on them.
        HideBorders()

        ' Each point gets its own random duration of 100 + Rnd()*900 ms, which is 100 up to just
        ' under 1000 ms because Rnd returns a value from 0 up to but not including 1. The four
        ' corners therefore drift out of step. Calling BeginAnimation again replaces any animation
        ' already running on that property.
        Eff.BeginAnimation(TiltEffect.Pt1Property, New Animation.PointAnimation( _
                                                        New Point(0, 0), New Point(0.4, 0.4), New Duration(TimeSpan.FromMilliseconds(100 + Rnd() * 900))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        ' Same shape as the other three calls: From is the matching corner of the unit square,
        ' AutoReverse plays it back, and Forever repeats the cycle. An acceleration and
        ' deceleration ratio of 0.5 each means the point speeds up for the first half of each leg
        ' and slows down for the second.
        Eff.BeginAnimation(TiltEffect.Pt2Property, New Animation.PointAnimation(
                                                        New Point(1, 0), New Point(0.6, 0.4), New Duration(TimeSpan.FromMilliseconds(100 + Rnd() * 900))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt3Property, New Animation.PointAnimation( _
                                                        New Point(0, 1), New Point(0.4, 0.6), New Duration(TimeSpan.FromMilliseconds(100 + Rnd() * 900))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt4Property, New Animation.PointAnimation( _
                                                        New Point(1, 1), New Point(0.6, 0.6), New Duration(TimeSpan.FromMilliseconds(100 + Rnd() * 900))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})
    End Sub

    '*******************************************************
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        HideBorders()

        ' Same targets as Button2, but with a fixed 400 ms for all four points. They stay in step,
        ' and each full cycle out and back takes 800 ms. At the turning point the four points form
        ' the square spanning 0.4 to 0.6 in both directions.
        Eff.BeginAnimation(TiltEffect.Pt1Property, New Animation.PointAnimation( _
                                                        New Point(0, 0), New Point(0.4, 0.4), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt2Property, New Animation.PointAnimation(
                                                        New Point(1, 0), New Point(0.6, 0.4), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt3Property, New Animation.PointAnimation( _
                                                        New Point(0, 1), New Point(0.4, 0.6), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt4Property, New Animation.PointAnimation( _
                                                        New Point(1, 1), New Point(0.6, 0.6), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})
    End Sub

    '*******************************************************
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button3.Click
        HideBorders()

        ' The left corners slide to x=0.5 and beyond the vertical bounds, to y=-0.2 and y=1.2. The
        ' right corners also move to x=0.5 but squeeze toward the middle, to y=0.2 and y=0.8. The
        ' points are not clamped to the 0–1 range.
        Eff.BeginAnimation(TiltEffect.Pt1Property, New Animation.PointAnimation( _
                                                        New Point(0, 0), New Point(0.5, -0.2), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt2Property, New Animation.PointAnimation(
                                                        New Point(1, 0), New Point(0.5, 0.2), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt3Property, New Animation.PointAnimation( _
                                                        New Point(0, 1), New Point(0.5, 1.2), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt4Property, New Animation.PointAnimation( _
                                                        New Point(1, 1), New Point(0.5, 0.8), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

    End Sub

    '*******************************************************
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button4.Click
        HideBorders()

        ' From and To are equal here and for Pt3, so the left corners stay fixed at (0,0) and
        ' (0,1). The animation still holds the property at that value, which overrides any local
        ' value set by a drag.
        Eff.BeginAnimation(TiltEffect.Pt1Property, New Animation.PointAnimation( _
                                                        New Point(0, 0), New Point(0, 0), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        ' The right corners swing all the way to the left edge, at x=0, and close in vertically to
        ' y=0.3 and y=0.7. The left edge stays put.
        Eff.BeginAnimation(TiltEffect.Pt2Property, New Animation.PointAnimation(
                                                        New Point(1, 0), New Point(0, 0.3), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt3Property, New Animation.PointAnimation( _
                                                        New Point(0, 1), New Point(0, 1), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt4Property, New Animation.PointAnimation( _
                                                        New Point(1, 1), New Point(0, 0.7), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

    End Sub

    '*******************************************************
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button5.Click
        HideBorders()

        ' At the turning point the left edge sits at x=0.4 between y=0.2 and 0.8. The right edge
        ' sits at x=0.9 between y=0.3 and 0.7. So the left edge ends taller than the right one.
        Eff.BeginAnimation(TiltEffect.Pt1Property, New Animation.PointAnimation( _
                                                        New Point(0, 0), New Point(0.4, 0.2), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt2Property, New Animation.PointAnimation(
                                                        New Point(1, 0), New Point(0.9, 0.3), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt3Property, New Animation.PointAnimation( _
                                                        New Point(0, 1), New Point(0.4, 0.8), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt4Property, New Animation.PointAnimation( _
                                                        New Point(1, 1), New Point(0.9, 0.7), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

    End Sub

    '*******************************************************
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button6.Click
        HideBorders()

        ' Each corner moves inward by a different amount: to (0.4,0.4), (0.7,0.3), (0.3,0.7) and
        ' (0.8,0.8). At the turning point the four points form an irregular four-sided shape.
        Eff.BeginAnimation(TiltEffect.Pt1Property, New Animation.PointAnimation( _
                                                        New Point(0, 0), New Point(0.4, 0.4), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt2Property, New Animation.PointAnimation(
                                                        New Point(1, 0), New Point(0.7, 0.3), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt3Property, New Animation.PointAnimation( _
                                                        New Point(0, 1), New Point(0.3, 0.7), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})

        Eff.BeginAnimation(TiltEffect.Pt4Property, New Animation.PointAnimation( _
                                                        New Point(1, 1), New Point(0.8, 0.8), New Duration(TimeSpan.FromMilliseconds(400))) With { _
                                                         .AutoReverse = True, .RepeatBehavior = Windows.Media.Animation.RepeatBehavior.Forever, .AccelerationRatio = 0.5, .DecelerationRatio = 0.5})
    End Sub

End Class
