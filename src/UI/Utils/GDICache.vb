' Keeps one shared, process-wide store of GDI+ pens, brushes and fonts, so drawing code can ask
' for an object by its construction arguments and get back the same instance on later calls
' instead of creating one each time. Each Get method folds its arguments into a Long key by
' repeated shift-and-Xor of their hash codes. It then looks that key up in a dictionary for that
' kind of object. On a miss it constructs the object and records it both in that dictionary and in
' one shared disposal list. Cleanup is driven by Application events: on idle the whole cache is
' dropped once the list grows past CleanupCacheSize, and on exit it is dropped unconditionally and
' the handlers are removed. Returned objects stay owned by the cache.
Imports System.Drawing.Drawing2D

Namespace UI.Utils
    Public NotInheritable Class GDICache
        ''' <summary>
        ''' Number of bits the running key is shifted left before the next hash code is Xored in;
        ''' the Boolean arguments use a shift of 1 instead, since a Boolean hashes to only 0 or 1.
        ''' </summary>
        Private Const _hashShift As Integer = 3
        ''' <summary>
        ''' Every object created by any Get method; Clean disposes through this list, while the
        ''' dictionaries below only index the same references for lookup.
        ''' </summary>
        Private _cachedObjects As ArrayList
        ''' <summary>
        ''' Pens from all three colour overloads of GetColorPen share this dictionary, each overload
        ''' folding its arguments in its own way.
        ''' </summary>
        Private _CachedColorPens As Dictionary(Of Long, Pen)
        Private _CachedBrushPens As Dictionary(Of Long, Pen)
        Private _SolidBrushes As Dictionary(Of Long, SolidBrush)
        Private _textureBrushes As Dictionary(Of Long, TextureBrush)
        Private _Font As Dictionary(Of Long, Font)
        Private _linearGradientBrushes As Dictionary(Of Long, LinearGradientBrush)
        Private _hatchBrushes As Dictionary(Of Long, HatchBrush)
        ''' <summary>
        ''' Path gradient brushes are split by the kind of argument they were built from, so each
        ''' kind has its own key space.
        ''' </summary>
        Private _pathGradientBrushesWithPath As Dictionary(Of Long, PathGradientBrush)
        Private _pathGradientBrushesWithPoint As Dictionary(Of Long, PathGradientBrush)
        Private _pathGradientBrushesWithPointF As Dictionary(Of Long, PathGradientBrush)
        ''' <summary>
        ''' Created lazily by Instance; because the constructor subscribes to Application events,
        ''' the first access also starts idle cleanup.
        ''' </summary>
        Private Shared _Instance As GDICache = Nothing
        Private Shared _syncLock As Object = New Object()
        ''' <summary>
        ''' Threshold for non-full cleanup, and the initial capacity of the disposal list when the
        ''' instance is built.
        ''' </summary>
        Private Shared _CleanupCacheSize As Integer = 150

        Public Shared ReadOnly Property Instance As GDICache
            Get
                ' Checked once without the lock for the common case and again inside it, so two
                ' threads racing on first access construct only one cache.
                If _Instance Is Nothing Then
                    SyncLock _syncLock
                        If _Instance Is Nothing Then
                            _Instance = New GDICache()
                        End If
                    End SyncLock
                End If
                Return _Instance
            End Get
        End Property

        ''' <summary>
        ''' Same lock object Clean holds while disposing and clearing, so a caller holding it keeps
        ''' a cleanup from running during its block.
        ''' </summary>
        Public Shared ReadOnly Property SyncRoot As Object
            Get
                Return Instance._cachedObjects.SyncRoot
            End Get
        End Property

        Public Shared Property CleanupCacheSize As Integer
            Get
                Return _CleanupCacheSize
            End Get
            Set(value As Integer)
                ' Values of 1 or less are ignored and the previous threshold is kept, e.g. setting
                ' 0 leaves the default 150 in place.
                If value > 1 Then
                    _CleanupCacheSize = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Each of these counters reads through Instance, so reading one creates the cache if it
        ''' does not exist yet.
        ''' </summary>
        Public Shared ReadOnly Property CachedObjects As Integer
            Get
                Return Instance._cachedObjects.Count
            End Get
        End Property

        Public Shared ReadOnly Property CachedColorPens As Integer
            Get
                Return Instance._CachedColorPens.Count
            End Get
        End Property

        Public Shared ReadOnly Property CachedBrushPens As Integer
            Get
                Return Instance._CachedBrushPens.Count
            End Get
        End Property

        Public Shared ReadOnly Property CachedFonts As Integer
            Get
                Return Instance._Font.Count
            End Get
        End Property

        Public Shared ReadOnly Property CachedHatchBrushes As Integer
            Get
                Return Instance._hatchBrushes.Count
            End Get
        End Property

        Public Shared ReadOnly Property CachedLinearGradientBrushes As Integer
            Get
                Return Instance._linearGradientBrushes.Count
            End Get
        End Property

        Public Shared ReadOnly Property CachedPathGradientBrushesWithPath As Integer
            Get
                Return Instance._pathGradientBrushesWithPath.Count
            End Get
        End Property

        Public Shared ReadOnly Property CachedPathGradientBrushesWithPoint As Integer
            Get
                Return Instance._pathGradientBrushesWithPoint.Count
            End Get
        End Property

        Public Shared ReadOnly Property CachedPathGradientBrushesWithPointF As Integer
            Get
                Return Instance._pathGradientBrushesWithPointF.Count
            End Get
        End Property

        Public Shared ReadOnly Property CachedSolidBrushes As Integer
            Get
                Return Instance._SolidBrushes.Count
            End Get
        End Property

        Public Shared ReadOnly Property CachedTextureBrushes As Integer
            Get
                Return Instance._textureBrushes.Count
            End Get
        End Property

        ''' <summary>
        ''' Private, so Instance is the only way to obtain a cache.
        ''' </summary>
        Private Sub New()
            ' AddressOf Clean binds to the (sender, e) overload, the only Clean matching the
            ' EventHandler signature.
            AddHandler Application.ApplicationExit, AddressOf Clean
            AddHandler Application.Idle, AddressOf OnApplicationIdle
            ' ArrayList.Synchronized makes each single call on the list, such as Add or Count,
            ' lock the list's SyncRoot.
            _cachedObjects = ArrayList.Synchronized(New ArrayList(_CleanupCacheSize))
            _CachedColorPens = New Dictionary(Of Long, Pen)()
            _CachedBrushPens = New Dictionary(Of Long, Pen)()
            _SolidBrushes = New Dictionary(Of Long, SolidBrush)()
            _textureBrushes = New Dictionary(Of Long, TextureBrush)()
            _Font = New Dictionary(Of Long, Font)()
            _linearGradientBrushes = New Dictionary(Of Long, LinearGradientBrush)()
            _hatchBrushes = New Dictionary(Of Long, HatchBrush)()
            _pathGradientBrushesWithPath = New Dictionary(Of Long, PathGradientBrush)()
            _pathGradientBrushesWithPoint = New Dictionary(Of Long, PathGradientBrush)()
            _pathGradientBrushesWithPointF = New Dictionary(Of Long, PathGradientBrush)()
        End Sub

        ''' <summary>
        ''' With full = True everything is disposed now; with False, disposal happens only when the
        ''' count exceeds CleanupCacheSize.
        ''' </summary>
        Public Shared Sub CleanCache(full As Boolean)
            Instance.Clean(full)
        End Sub

        Private Sub Clean(full As Boolean)
            If _cachedObjects.Count <> 0 Then
                ' Cleanup is all-or-nothing: with the default threshold of 150, an idle call with
                ' 151 objects disposes all 151 and empties every dictionary, while one with 150
                ' does nothing.
                If full OrElse _cachedObjects.Count > _CleanupCacheSize Then
                    SyncLock _cachedObjects.SyncRoot
                        ' Disposal walks the single list rather than each dictionary, so every
                        ' object is disposed exactly once even though a dictionary also references
                        ' it.
                        For Each cachedObject As IDisposable In _cachedObjects
                            cachedObject.Dispose()
                        Next
                        ' Every index is cleared together with the list, so no later lookup can
                        ' hand out an object that has just been disposed.
                        _cachedObjects.Clear()
                        _CachedColorPens.Clear()
                        _CachedBrushPens.Clear()
                        _SolidBrushes.Clear()
                        _textureBrushes.Clear()
                        _Font.Clear()
                        _linearGradientBrushes.Clear()
                        _hatchBrushes.Clear()
                        _pathGradientBrushesWithPath.Clear()
                        _pathGradientBrushesWithPoint.Clear()
                        _pathGradientBrushesWithPointF.Clear()
                    End SyncLock
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs on each Application.Idle, so the threshold is checked whenever the message loop
        ''' runs out of work.
        ''' </summary>
        Private Sub OnApplicationIdle(sender As Object, e As EventArgs)
            Clean(False)
        End Sub

        ''' <summary>
        ''' ApplicationExit handler: after the full cleanup it unhooks both handlers, so the static
        ''' Application events no longer reference this instance.
        ''' </summary>
        Private Sub Clean(sender As Object, e As EventArgs)
            Clean(True)
            RemoveHandler Application.ApplicationExit, AddressOf Clean
            RemoveHandler Application.Idle, AddressOf OnApplicationIdle
        End Sub

        Public Function GetColorPen(color As Color, width As Single) As Pen
            ' CLng widens the hash before the shift so no high bits are lost; e.g. a colour hash
            ' of 5 and a width hash of 2 give (5 << 3) Xor 2 = 40 Xor 2 = 42.
            Dim key As Long = CLng(color.GetHashCode()) << _hashShift Xor width.GetHashCode()
            Dim result As Pen = Nothing
            ' On a hit the existing pen is returned as is; it is shared with every caller that
            ' asked with the same arguments, so setting its properties or disposing it affects
            ' them all.
            If Not _CachedColorPens.TryGetValue(key, result) Then
                result = New Pen(color, width)
                _CachedColorPens.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetColorPen(color As Color, width As Single, startCap As LineCap, endCap As LineCap) As Pen
            ' Each further argument shifts the running key left by 3 first; e.g. hashes colour 1,
            ' width 0, startCap 2 and endCap 3 give 8, then (8 << 3) Xor 2 = 66, then (66 << 3)
            ' Xor 3 = 531.
            Dim key As Long = (((CLng(color.GetHashCode()) << _hashShift Xor width.GetHashCode()) << _hashShift Xor startCap.GetHashCode()) << _hashShift) Xor endCap.GetHashCode()
            Dim result As Pen = Nothing
            If Not _CachedColorPens.TryGetValue(key, result) Then
                result = New Pen(color, width)
                ' The caps are set after construction because this Pen constructor takes only
                ' colour and width.
                result.StartCap = startCap
                result.EndCap = endCap
                _CachedColorPens.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetColorPen(color As Color, width As Single, dashStyle As DashStyle) As Pen
            Dim key As Long = ((CLng(color.GetHashCode()) << _hashShift Xor width.GetHashCode()) << _hashShift) Xor dashStyle.GetHashCode()
            Dim result As Pen = Nothing
            If Not _CachedColorPens.TryGetValue(key, result) Then
                result = New Pen(color, width)
                result.DashStyle = dashStyle
                _CachedColorPens.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetColorPen(color As Color) As Pen
            ' Delegates with width 1, so it returns the same cached pen as GetColorPen(color,
            ' 1.0F).
            Return GetColorPen(color, 1.0F)
        End Function

        Public Function GetBrushPen(brush As Brush, width As Single) As Pen
            ' Checked up front because brush.GetHashCode below would otherwise fail with a
            ' NullReferenceException that does not name the parameter.
            If brush Is Nothing Then
                Throw New ArgumentNullException("brush", "Parameter cannot be null.")
            End If
            Dim key As Long = CLng(brush.GetHashCode()) << _hashShift Xor width.GetHashCode()
            Dim result As Pen = Nothing
            If Not _CachedBrushPens.TryGetValue(key, result) Then
                result = New Pen(brush, width)
                _CachedBrushPens.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetBrushPen(brush As Brush) As Pen
            ' Delegates with width 1, sharing the entry of GetBrushPen(brush, 1.0F).
            Return GetBrushPen(brush, 1.0F)
        End Function

        Public Function GetSolidBrush(color As Color) As SolidBrush
            ' A solid brush depends only on its colour, so the colour's hash code is the key
            ' without any shifting.
            Dim key As Long = color.GetHashCode()
            Dim result As SolidBrush = Nothing
            If Not _SolidBrushes.TryGetValue(key, result) Then
                result = New SolidBrush(color)
                _SolidBrushes.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetTextureBrush(image As Image, wrapMode As WrapMode, dstRect As RectangleF) As TextureBrush
            If image Is Nothing Then
                Throw New ArgumentNullException("image", "Parameter cannot be null.")
            End If
            ' Folds the image hash, the wrap mode and the destination rectangle in that order.
            Dim key As Long = ((CLng(image.GetHashCode()) << _hashShift Xor wrapMode.GetHashCode()) << _hashShift) Xor dstRect.GetHashCode()
            Dim result As TextureBrush = Nothing
            If Not _textureBrushes.TryGetValue(key, result) Then
                result = New TextureBrush(image, wrapMode, dstRect)
                _textureBrushes.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetTextureBrush(image As Image, wrapMode As WrapMode, dstRect As Rectangle) As TextureBrush
            ' Converts to RectangleF and delegates, so a Rectangle and a RectangleF with the same
            ' values share one cached brush.
            Return GetTextureBrush(image, wrapMode, New RectangleF(dstRect.Left, dstRect.Top, dstRect.Width, dstRect.Height))
        End Function

        Public Function GetFont(familyName As String, emSize As Single, style As FontStyle, unit As GraphicsUnit, characterSet As Byte, isVerticalFont As Boolean) As Font
            If familyName Is Nothing Then
                Throw New ArgumentNullException("familyName", "Parameter cannot be null.")
            End If
            ' Five components are folded with 3-bit shifts; the last step shifts by only 1,
            ' leaving one bit for isVerticalFont, whose hash is 0 or 1.
            Dim key As Long = (((((CLng(familyName.GetHashCode()) << _hashShift Xor emSize.GetHashCode()) << _hashShift Xor style.GetHashCode()) << _hashShift Xor unit.GetHashCode()) << _hashShift Xor characterSet.GetHashCode()) << 1) Xor isVerticalFont.GetHashCode()
            Dim result As Font = Nothing
            If Not _Font.TryGetValue(key, result) Then
                result = New Font(familyName, emSize, style, unit, characterSet, isVerticalFont)
                _Font.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetFont(fontFamily As FontFamily, emSize As Single, style As FontStyle) As Font
            Dim key As Long = ((CLng(fontFamily.GetHashCode()) << _hashShift Xor emSize.GetHashCode()) << _hashShift) Xor style.GetHashCode()
            Dim result As Font = Nothing
            If Not _Font.TryGetValue(key, result) Then
                result = New Font(fontFamily, emSize, style)
                _Font.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetFont(font As Font, style As FontStyle) As Font
            If font Is Nothing Then
                Throw New ArgumentNullException("font", "Parameter cannot be null.")
            End If
            ' Builds a restyled copy of an existing font; the source font's hash code and the
            ' requested style together select the cached result.
            Dim key As Long = CLng(font.GetHashCode()) << _hashShift Xor style.GetHashCode()
            Dim result As Font = Nothing
            If Not _Font.TryGetValue(key, result) Then
                result = New Font(font, style)
                _Font.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' The four LinearGradientBrush overloads share one dictionary, each folding its own
        ''' arguments in its own order.
        ''' </summary>
        Public Function GetLinearGradientBrush(rect As Rectangle, color1 As Color, color2 As Color, linearGradientMode As LinearGradientMode) As LinearGradientBrush
            Dim key As Long = (((CLng(rect.GetHashCode()) << _hashShift Xor color1.GetHashCode()) << _hashShift Xor color2.GetHashCode()) << _hashShift) Xor linearGradientMode.GetHashCode()
            Dim result As LinearGradientBrush = Nothing
            If Not _linearGradientBrushes.TryGetValue(key, result) Then
                result = New LinearGradientBrush(rect, color1, color2, linearGradientMode)
                _linearGradientBrushes.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetLinearGradientBrush(rect As RectangleF, color1 As Color, color2 As Color, angle As Single) As LinearGradientBrush
            Dim key As Long = (((CLng(rect.GetHashCode()) << _hashShift Xor color1.GetHashCode()) << _hashShift Xor color2.GetHashCode()) << _hashShift) Xor angle.GetHashCode()
            Dim result As LinearGradientBrush = Nothing
            If Not _linearGradientBrushes.TryGetValue(key, result) Then
                result = New LinearGradientBrush(rect, color1, color2, angle)
                _linearGradientBrushes.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetLinearGradientBrush(rect As RectangleF, color1 As Color, color2 As Color, angle As Single, isAngleScalable As Boolean) As LinearGradientBrush
            ' Same as the previous overload, with isAngleScalable folded in last after a 1-bit
            ' shift.
            Dim key As Long = ((((CLng(rect.GetHashCode()) << _hashShift Xor color1.GetHashCode()) << _hashShift Xor color2.GetHashCode()) << _hashShift Xor angle.GetHashCode()) << 1) Xor isAngleScalable.GetHashCode()
            Dim result As LinearGradientBrush = Nothing
            If Not _linearGradientBrushes.TryGetValue(key, result) Then
                result = New LinearGradientBrush(rect, color1, color2, angle, isAngleScalable)
                _linearGradientBrushes.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetLinearGradientBrush(point1 As Point, point2 As Point, color1 As Color, color2 As Color) As LinearGradientBrush
            Dim key As Long = (((CLng(point1.GetHashCode()) << _hashShift Xor point2.GetHashCode()) << _hashShift Xor color1.GetHashCode()) << _hashShift) Xor color2.GetHashCode()
            Dim result As LinearGradientBrush = Nothing
            If Not _linearGradientBrushes.TryGetValue(key, result) Then
                result = New LinearGradientBrush(point1, point2, color1, color2)
                _linearGradientBrushes.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetHatchBrush(hatchStyle As HatchStyle, foreColor As Color, backColor As Color) As HatchBrush
            ' Folds the hatch style, fore colour and back colour in that order.
            Dim key As Long = ((CLng(hatchStyle.GetHashCode()) << _hashShift Xor foreColor.GetHashCode()) << _hashShift) Xor backColor.GetHashCode()
            Dim result As HatchBrush = Nothing
            If Not _hatchBrushes.TryGetValue(key, result) Then
                result = New HatchBrush(hatchStyle, foreColor, backColor)
                _hatchBrushes.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetPathGradientBrush(path As GraphicsPath) As PathGradientBrush
            If path Is Nothing Then
                Throw New ArgumentNullException("path", "Parameter cannot be null.")
            End If
            ' Path-based brushes are keyed by the path's hash code alone.
            Dim key As Long = path.GetHashCode()
            Dim result As PathGradientBrush = Nothing
            If Not _pathGradientBrushesWithPath.TryGetValue(key, result) Then
                result = New PathGradientBrush(path)
                _pathGradientBrushesWithPath.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetPathGradientBrush(points As Point(), wrapMode As WrapMode) As PathGradientBrush
            Dim pointsHash As Long = 0L
            Dim key As Long
            Dim result As PathGradientBrush
            ' Folds each point in array order; e.g. points hashing to 1 and 2 give (0 << 3) Xor 1
            ' = 1, then (1 << 3) Xor 2 = 10, and key = (10 << 3) Xor the wrap mode hash. An empty
            ' array leaves the hash at 0, so the key is the wrap mode's hash alone. A Nothing
            ' array fails at points.Length before any brush is made.
            For index As Integer = 0 To points.Length - 1
                pointsHash = pointsHash << _hashShift Xor points(index).GetHashCode()
            Next
            key = pointsHash << _hashShift Xor wrapMode.GetHashCode()
            result = Nothing
            If Not _pathGradientBrushesWithPoint.TryGetValue(key, result) Then
                result = New PathGradientBrush(points, wrapMode)
                _pathGradientBrushesWithPoint.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetPathGradientBrush(points As Point()) As PathGradientBrush
            ' Defaults to WrapMode.Clamp, so it shares entries with the two-argument call using
            ' Clamp.
            Return GetPathGradientBrush(points, WrapMode.Clamp)
        End Function

        Public Function GetPathGradientBrush(points As PointF(), wrapMode As WrapMode) As PathGradientBrush
            Dim pointsHash As Long = 0L
            Dim key As Long
            Dim result As PathGradientBrush
            For index As Integer = 0 To points.Length - 1
                ' Same folding as the Point() overload, but entries go to a separate dictionary,
                ' so a Point() array and a PointF() array never share a brush.
                pointsHash = pointsHash << _hashShift Xor points(index).GetHashCode()
            Next
            key = pointsHash << _hashShift Xor wrapMode.GetHashCode()
            result = Nothing
            If Not _pathGradientBrushesWithPointF.TryGetValue(key, result) Then
                result = New PathGradientBrush(points, wrapMode)
                _pathGradientBrushesWithPointF.Add(key, result)
                _cachedObjects.Add(result)
            End If
            Return result
        End Function

        Public Function GetPathGradientBrush(points As PointF()) As PathGradientBrush
            ' Defaults to WrapMode.Clamp, sharing entries with the two-argument PointF() call
            ' using Clamp.
            Return GetPathGradientBrush(points, WrapMode.Clamp)
        End Function
    End Class
End Namespace
