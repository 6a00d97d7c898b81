' Holds the ordered list of shapes that make up one picture and runs drawing, hit testing,
' selection, layering and label numbering over it. List order is paint order: Draw walks from
' index 0 upward, so later items cover earlier ones. SelectObjectAt and ObjectIsAt walk downward,
' so the item painted on top is found first. Index 0 is treated as the background by
' DrawBackground and DrawNotBackground. GenerateThumbnail paints with Draw and crops with
' GetBounds, so both work in the same coordinates.
Imports System.Xml.Serialization

Namespace Drawable

    <Serializable()> _
    Public Class DrawablePicture
        Implements IDisposable


        ''' <summary>
        ''' The XmlElement entries let XmlSerializer write and read each listed subclass inside the
        ''' untyped ArrayList; a drawable subclass that is not listed here cannot be serialized
        ''' through this field.
        ''' </summary>
        <XmlElement(GetType(Drawable)), _
         XmlElement(GetType(DrawableLabel)), _
         XmlElement(GetType(DrawableMarquee)), _
         XmlElement(GetType(DrawableImg)), _
         XmlElement(GetType(DrawableZoom)), _
         XmlElement(GetType(DrawablePen)), _
         XmlElement(GetType(DrawableComment))> _
        Public Drawables As New ArrayList
        Public FileName As String = ""
        ''' <summary>
        ''' Highest LabelNumber among the labels; CalculateMaximumLabelNumber and Remove set it, Add
        ''' does not.
        ''' </summary>
        Public MaximumLabelNumber As Integer = 0
        Private _LabelSizes As DrawableLabel.LabelSize = DrawableLabel.LabelSize.Small
        Public Property LabelSizes() As DrawableLabel.LabelSize
            Get
                Return _LabelSizes
            End Get
            Set(ByVal Value As DrawableLabel.LabelSize)
                ' Labels are only touched when the size actually changes, and the enum value
                ' itself is written as the width. The exact-type test passes over any subclass of
                ' DrawableLabel.
                If Value <> _LabelSizes Then
                    _LabelSizes = Value
                    For Each d As Drawable In Drawables
                        If d.GetType Is GetType(DrawableLabel) Then
                            CType(d, DrawableLabel).Width = _LabelSizes
                        End If
                    Next
                End If
            End Set
        End Property

        Private _SelectedDrawable As Drawable
        Public Property SelectedDrawable() As Drawable
            Get
                Return _SelectedDrawable
            End Get
            Set(ByVal Value As Drawable)
                ' Clearing the old item's flag before setting the new one keeps at most one
                ' drawable marked through this property; assigning Nothing just deselects.
                If Not _SelectedDrawable Is Nothing Then _SelectedDrawable.IsSelected = False
                _SelectedDrawable = Value
                If Not _SelectedDrawable Is Nothing Then _SelectedDrawable.IsSelected = True
            End Set
        End Property

        Public Function GenerateThumbnail(ByVal Width As Integer, ByVal Height As Integer) As Image
            ' The whole picture is painted onto a bitmap the size of the virtual screen, so
            ' anything drawn outside that area does not reach the thumbnail.
            Dim bound As Rectangle = SystemInformation.VirtualScreen
            Dim bit As New Bitmap(bound.Width, bound.Height)
            Try
                Dim gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bit)
                Me.Draw(gr)
                gr.Dispose()

                Dim gp As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath(Drawing2D.FillMode.Alternate)
                gp.AddRectangle(Me.GetBounds)
                gp.CloseAllFigures()
                ' Cropped to the union of drawable bounds before scaling; the uncropped bitmap is
                ' disposed.
                Dim Whole As Bitmap = bit
                bit = Library.Crop(bit, gp)
                If Not bit Is Whole Then Whole.Dispose()

                gp.Dispose()

                ' Taking the smaller ratio keeps the aspect ratio: a 400 by 200 crop asked to fit
                ' 100 by 100 gives ratios 0.25 and 0.5, so the thumbnail is 100 by 50.
                Dim CropWidth As Double = Width / bit.Width
                Dim CropHeight As Double = Height / bit.Height
                Dim NewWidth As Integer = CInt(Math.Min(CropWidth, CropHeight) * bit.Width)
                Dim NewHeight As Integer = CInt(Math.Min(CropWidth, CropHeight) * bit.Height)

                Return bit.GetThumbnailImage(NewWidth, NewHeight, Nothing, Nothing)
            Finally
                ' The cropped bitmap is released here, after GetThumbnailImage has made the
                ' separate image that is returned.
                If Not bit Is Nothing Then bit.Dispose()
            End Try
        End Function

        Public Sub CalculateMaximumLabelNumber()
            MaximumLabelNumber = 0
            For Each d As Drawable In Drawables
                If d.GetType Is GetType(DrawableLabel) Then
                    MaximumLabelNumber = Math.Max(MaximumLabelNumber, CType(d, DrawableLabel).LabelNumber)
                End If
            Next
        End Sub
        Public Sub Add(ByVal new_drawable As Drawable)
            Drawables.Add(new_drawable)
        End Sub

        Public Sub Remove(ByVal Target As Drawable)
            Dim TargetLabel As Integer
            If Target.GetType Is GetType(DrawableLabel) Then TargetLabel = CType(Target, DrawableLabel).LabelNumber
            Drawables.Remove(Target)
            If Target.GetType Is GetType(DrawableLabel) Then
                ' Labels numbered above the removed one shift down by one to close the gap, and
                ' the maximum is rebuilt in the same pass; removing 2 from labels 1, 2, 3 leaves
                ' 1, 2 with maximum 2.
                MaximumLabelNumber = 0
                For Each d As Drawable In Drawables
                    If d.GetType Is GetType(DrawableLabel) Then
                        If CType(d, DrawableLabel).LabelNumber > TargetLabel Then
                            Dim dd As DrawableLabel = CType(d, DrawableLabel)
                            dd.LabelNumber -= 1
                        End If
                        MaximumLabelNumber = Math.Max(MaximumLabelNumber, CType(d, DrawableLabel).LabelNumber)
                    End If
                Next
            End If
        End Sub

        Public Function SelectObjectAt(ByVal x As Integer, ByVal y As Integer, Optional ByVal DeselectExisting As Boolean = True) As Drawable
            ' When DeselectExisting is False and nothing is hit, the earlier selection stays and
            ' is returned.
            If DeselectExisting Then SelectedDrawable = Nothing


            ' Searching from the end finds the item painted on top; an empty item is passed over
            ' even when the point hits it.
            For i As Integer = Drawables.Count - 1 To 0 Step -1
                Dim d As Drawable = Drawables(i)
                If Not d.TrySelect(x, y) = DrawableState.none AndAlso Not d.IsEmpty Then
                    SelectedDrawable = d
                    Exit For
                End If
            Next i

            Return SelectedDrawable
        End Function
        Public Enum DrawableState
            dragging
            rotating
            scalebr
            scaletr
            scalebl
            scaletl
            iconclick
            none
        End Enum
        Public Enum PenStates
            comment
            marquee
            pen
            zoom
            colorpicker
            label
        End Enum
        Public Function ObjectIsAt(ByVal x As Integer, ByVal y As Integer) As DrawableState
            Dim newstate As DrawableState = DrawableState.none
            ' Each item's PointIsOver runs until one reports a hit, so hover side effects happen
            ' on every item above that one.
            For i As Integer = Drawables.Count - 1 To 0 Step -1
                Dim d As Drawable = Drawables(i)
                newstate = d.PointIsOver(x, y)
                If newstate <> DrawableState.none Then
                    Return newstate
                End If
            Next i
            Return DrawableState.none
        End Function

        Public Sub Draw(ByVal gr As System.Drawing.Graphics)
            ' DrawBackground followed by DrawNotBackground draws the same items, but leaves the
            ' smoothing mode as the caller set it.
            gr.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            For Each d As Drawable In Drawables
                d.Draw(gr)
            Next
        End Sub

        Public Sub DrawBackground(ByVal gr As System.Drawing.Graphics)
            If Drawables.Count = 0 Then Exit Sub
            Dim b As Drawable = Drawables(0)
            b.Draw(gr)
        End Sub
        Public Sub DrawNotBackground(ByVal gr As System.Drawing.Graphics)
            For i As Integer = 1 To Drawables.Count - 1
                Dim b As Drawable = Drawables(i)
                b.Draw(gr)
            Next
        End Sub

        Public Function GetBounds() As Rectangle
            ' A picture with no drawables covers nothing.
            If Drawables.Count = 0 Then Return Rectangle.Empty
            ' Minimums start at 10000 and maximums at 0, then move to each drawable's edges. For
            ' boxes (10,20,30,40) and (5,50,10,10) the extremes are 5, 20, 40 and 60; widening by
            ' one and keeping the corner at zero or more gives Rectangle(4,19,37,42).
            Dim minx As Integer = 10000
            Dim maxx As Integer = 0
            Dim miny As Integer = 10000
            Dim maxy As Integer = 0
            Dim extend As Integer = 1
            For Each d As Drawable In Drawables
                Dim b As Rectangle = d.GetBounds
                If b.Left < minx Then minx = b.Left
                If b.Top < miny Then miny = b.Top
                If b.Left + b.Width > maxx Then maxx = b.Left + b.Width
                If b.Top + b.Height > maxy Then maxy = b.Top + b.Height
            Next

            minx = Math.Max(minx - extend, 0)
            miny = Math.Max(miny - extend, 0)
            maxx = maxx + extend
            maxy = maxy + extend

            Return New Rectangle(minx, miny, maxx - minx, maxy - miny)
        End Function
        Public Sub SetLayerDepth(ByVal dr As Drawable, ByVal Depth As Integer)
            If dr Is Nothing Then Exit Sub
            ' After removal Depth must lie between 0 and the remaining count, or ArrayList.Insert
            ' throws; an item not in the list is simply inserted.
            Drawables.Remove(dr)
            Drawables.Insert(Depth, dr)
        End Sub

        Public Sub BringToFront(ByVal dr As Drawable)
            If dr Is Nothing Then Exit Sub
            Drawables.Remove(dr)
            ' Inserting at Count appends, so the item is painted last and found first by hit
            ' tests.
            Drawables.Insert(Drawables.Count, dr)
        End Sub

        Public Sub Delete(ByVal dr As Drawable)
            If dr Is Nothing Then Exit Sub
            Drawables.Remove(dr)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' A failure while disposing one item is written to the trace and ends the loop, so
            ' later items are not disposed.
            Try
                For Each d As Drawable In Drawables
                    d.Dispose()
                    d = Nothing
                Next
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

        End Sub

    End Class

End Namespace
