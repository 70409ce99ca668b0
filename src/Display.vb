''' <summary>
''' Draws time-series samples as a line chart into a 32-bit bitmap: a cyan grid, value labels on
''' both sides, a legend, and timestamps along the top and bottom. Series are registered with
''' AddVariable and fed either one point at a time through NewPoint or all at once from a DataTable
''' through setDataTable. Both paths store samples in the nested CollectionOfMyArray, whose MyArray
''' rings keep the newest BufferSize points of each series. Every change calls Draw, which rebuilds
''' the whole bitmap through Resize. The x axis is each series' age from its own newest point,
''' scaled by TimeInterval milliseconds per slot, and the y axis maps Minimum_Y to Maximum_Y onto
''' the plot height.
''' </summary>
Public Class Display
    Private part As Bitmap
    Private dt, tn As String
    Private g As Graphics
    Private Min As Integer = 0
    Private Max As Integer = 1023
    Private xLC As Integer = 15
    Private yLC As Integer = 9
    Private Interval As Double = 100
    Private mArr As New CollectionOfMyArray
    Private d As Date = Now
    ''' <summary>
    ''' d holds the timestamp shown at the right edge, and the two date fields hold the timestamps
    ''' shown at the left edge and the midline.
    ''' </summary>
    Private de, d05 As Date 'de-data i ora scanari de 1024, d05-scanari de 512

    Private Width, Height As Integer

    ''' <summary>
    ''' Draws an empty grid at once, so GetImage has an image before any data arrives.
    ''' </summary>
    Public Sub New(ByVal x As Integer, ByVal y As Integer)
        Width = x : Height = y
        Resize(x, y)
    End Sub

    ''' <summary>
    ''' Each Draw replaces this bitmap with a new one, so a reference held from an earlier call
    ''' keeps showing the older frame.
    ''' </summary>
    Public ReadOnly Property GetImage() As Bitmap
        Get
            Return part
        End Get
    End Property

    ''' <summary>
    ''' Repaints everything from scratch at the given size and stores the size for later Draw calls.
    ''' The plot frame runs from 4% to 96% of the width and from 3% to 96% of the height. Example:
    ''' at 800 x 600 the frame is x 32 to 768 and y 18 to 576.
    ''' </summary>
    Public Sub Resize(ByVal x As Integer, ByVal y As Integer)
        Width = x : Height = y
        part = New Bitmap(x, y, Imaging.PixelFormat.Format32bppArgb)
        g = Graphics.FromImage(part)
        g.FillRectangle(Brushes.Black, 0, 0, x, y)

        Dim LineC As New Pen(Color.Cyan, 3)

        Dim jk As Integer
        Dim txtFont As System.Drawing.Font

        Dim xor1 As Integer = 0.04 * x
        Dim xor2 As Integer = 0.96 * x
        Dim yor1 As Integer = 0.03 * y
        Dim yor2 As Integer = 0.96 * y
        ' The outer frame and the centre cross use the 3-pixel pen. The finer division lines use
        ' Pens.Cyan.
        g.DrawLine(LineC, xor1, yor1, xor1, yor2)
        g.DrawLine(LineC, xor2, yor1, xor2, yor2)
        g.DrawLine(LineC, xor1 + CInt((xor2 - xor1) / 2), yor1, xor1 + CInt((xor2 - xor1) / 2), yor2)
        g.DrawLine(LineC, xor1, yor1, xor2, yor1)
        g.DrawLine(LineC, xor1, yor2, xor2, yor2)
        g.DrawLine(LineC, xor1, yor1 + CInt((yor2 - yor1) / 2), xor2, yor1 + CInt((yor2 - yor1) / 2))


        txtFont = New Drawing.Font("arial", 8, Drawing.FontStyle.Regular)
        ' xLC - 1 is the number of vertical divisions, so xLC must be at least 2. Example: xLC 15
        ' on a 736-pixel-wide frame gives divisions of about 52.6 pixels.
        For jk = 1 To xLC - 1
            g.DrawLine(Pens.Cyan, xor1 + CInt((xor2 - xor1) * jk / (xLC - 1)), yor1, xor1 + CInt((xor2 - xor1) * jk / (xLC - 1)), yor2)
        Next

        ' A bracket under the frame spans divisions 2 to 3, with ticks from 5 pixels below the
        ' frame down to the font size.
        g.DrawLine(Pens.Cyan, xor1 + CInt((xor2 - xor1) * 2 / (xLC - 1)), yor2 + txtFont.Size, xor1 + CInt((xor2 - xor1) * 3 / (xLC - 1)), yor2 + txtFont.Size)
        g.DrawLine(Pens.Cyan, xor1 + CInt((xor2 - xor1) * 2 / (xLC - 1)), yor2 + 5, xor1 + CInt((xor2 - xor1) * 2 / (xLC - 1)), yor2 + txtFont.Size)
        g.DrawLine(Pens.Cyan, xor1 + CInt((xor2 - xor1) * 3 / (xLC - 1)), yor2 + 5, xor1 + CInt((xor2 - xor1) * 3 / (xLC - 1)), yor2 + txtFont.Size)
        ' The scale bar spans one division, and its label is that division's time in seconds.
        ' Example: 100 ms, BufferSize 1024 and 14 divisions give 100 * 1023 / 14000, shown as 7.307.
        g.DrawString(String.Format("={0:N3}s", TimeInterval * (mArr.BufferSize - 1) / (1000 * (xLC - 1))), txtFont, Brushes.Crimson, xor1 + CInt((xor2 - xor1) * 3 / (xLC - 1)) + txtFont.Size, yor2)

        ' Left labels are shifted left by one font size per digit of Max. Example: 1023 is 4
        ' characters, so the labels start 32 pixels left of the frame.
        g.DrawString(Max, txtFont, Brushes.Crimson, xor1 - Max.ToString.Length * txtFont.Size, yor1)
        g.DrawString(String.Format("{0:N1}", (Max + Min) / 2), txtFont, Brushes.Crimson, xor1 - Max.ToString.Length * txtFont.Size, CInt(0.5 * y))
        g.DrawString(Min, txtFont, Brushes.Crimson, xor1 - Max.ToString.Length * txtFont.Size, yor2 - 2 * txtFont.Size)

        g.DrawString(Max, txtFont, Brushes.Crimson, xor2, yor1)
        g.DrawString(String.Format("{0:N1}", (Max + Min) / 2), txtFont, Brushes.Crimson, xor2, CInt(0.5 * y))
        g.DrawString(Min, txtFont, Brushes.Crimson, xor2, yor2 - 2 * txtFont.Size)


        ' yLC - 1 horizontal divisions. The default 9 gives 8 bands.
        For jk = 1 To yLC - 1
            g.DrawLine(Pens.Cyan, xor1, yor1 + CInt((yor2 - yor1) * jk / (yLC - 1)), xor2, yor1 + CInt((yor2 - yor1) * jk / (yLC - 1)))
        Next

        Dim Pen1 As Pen
        Dim j, a, b, j1, v1, v0 As Integer
        Dim s As String
        Dim t1, t0 As TimeSpan
        Dim ct As Double
        ' kTx is pixels per buffer slot. Example: 736 pixels over 1023 slots is about 0.72 pixels,
        ' so a point aged 1023 * 100 ms sits on the left frame edge.
        Dim kTx As Double = (xor2 - xor1) / (mArr.BufferSize - 1)
        ' Max must differ from Min, since their difference is the divisor. Y is yor2 minus the
        ' value's height above Min times pixels per unit.
        Dim kTy As Double = (yor2 - yor1) / (Max - Min)


        ' Series with fewer than two points get neither a legend entry nor a line.
        For j = 0 To mArr.Count - 1
            If mArr(j).Count > 1 Then
                Pen1 = New Pen(mArr(j).Color, 2)
                ' Legend row j holds the name, with the colour swatch one row lower. The name
                ' falls back to the field key when it is blank.
                g.DrawLine(Pen1, xor2 - 3 * txtFont.Size, yor1 + 2 * (j + 1) * txtFont.Size, xor2, yor1 + (j + 1) * 2 * txtFont.Size)
                s = IIf(mArr(j).Name = "", mArr(j).Field, mArr(j).Name)
                g.DrawString(s, txtFont, Pen1.Brush, xor2 - (4 + s.Length) * txtFont.Size, yor1 + 2 * j * txtFont.Size)

                If mArr(j).Count > mArr.BufferSize - 1 Then
                    d = mArr.MinimumT
                End If

                ' ct is the series' full time span in milliseconds, from its oldest stored point
                ' to its newest.
                t1 = mArr(j)(mArr(j).Count - 1).t.Subtract(mArr(j)(0).t)
                ct = t1.TotalMilliseconds
                j1 = mArr(j).Count - 1
                ' d ends up as the newest time of the last series drawn. It becomes the right-hand
                ' timestamp.
                d = mArr(j)(j1).t

                ' Walks from the newest point to the oldest. Each step joins point b with the
                ' older point b - 1, measuring both ages from the newest point.
                For b = j1 To 1 Step -1
                    t0 = mArr(j)(j1).t.Subtract(mArr(j)(b).t)
                    a = xor2 - CInt(kTx * t0.TotalMilliseconds / TimeInterval)
                    t1 = mArr(j)(j1).t.Subtract(mArr(j)(b - 1).t)
                    ' A date is kept only when the series spans more than 511 intervals. It is the
                    ' oldest point whose age is still within 511 intervals. Example: with Interval
                    ' 100, points aged 51000 and 51200 ms pick the 51000 ms point. A shorter span
                    ' resets the date to Nothing, which shows as NA.
                    If ct > 511 * Interval Then
                        If t0.TotalMilliseconds <= 511 * Interval And t1.TotalMilliseconds > 511 * Interval Then
                            d05 = mArr(j)(b).t
                        End If
                    Else
                        d05 = Nothing
                    End If
                    ' Same choice at 1023 intervals, for the left-edge label.
                    If ct > 1023 * Interval Then
                        If t0.TotalMilliseconds <= 1023 * Interval And t1.TotalMilliseconds > 1023 * Interval Then
                            de = mArr(j)(b).t
                        End If
                    Else
                        de = Nothing
                    End If

                    jk = xor2 - CInt(kTx * t1.TotalMilliseconds / TimeInterval)
                    ' Example: with Min 0, Max 1023 and a frame from 18 to 576, a value of 512
                    ' plots at about y 297.
                    v1 = yor2 - CInt((mArr(j)(b).val - Min) * kTy)
                    v0 = yor2 - CInt((mArr(j)(b - 1).val - Min) * kTy)
                    g.DrawLine(Pen1, a, v1, jk, v0)
                Next
                ' Each series gets its own pen in its colour, disposed once its line is drawn.
                Pen1.Dispose()
            End If
        Next

        Dim d1, d2 As String
        ' A Date equal to Nothing is the type's default. In that case the label reads NA.
        If d05.Date = Nothing Then
            d1 = "NA"
        Else
            ' When the point falls on the same day as the right-edge time, only the clock time is
            ' shown.
            If d.Date = d05.Date Then
                d1 = d05.ToString("HH:mm:ss")
            Else
                d1 = d05.ToString("dd.MM.yyy HH:mm:ss")
            End If
        End If


        If de.Date = Nothing Then
            d2 = "NA"
        Else
            If d.Date = de.Date Then
                d2 = de.ToString("HH:mm:ss")
            Else
                d2 = de.ToString("dd.MM.yyy HH:mm:ss")
            End If
        End If


        ' The three timestamps are drawn twice: under the frame and again at the top of the image.
        g.DrawString(d2, txtFont, Brushes.Cyan, CInt(0.03 * x) - 2 * txtFont.Size, yor2)
        g.DrawString(d.ToString("dd.MM.yyy HH:mm:ss"), txtFont, Brushes.Cyan, CInt(0.97 * x) - d.ToString.Length * txtFont.Size / 1.5, yor2)
        g.DrawString(d1, txtFont, Brushes.Cyan, CInt(0.5 * x) - 4 * txtFont.Size, yor2)

        g.DrawString(d2, txtFont, Brushes.Cyan, CInt(0.03 * x) - 2 * txtFont.Size, 0)
        g.DrawString(d.ToString("dd.MM.yyy HH:mm:ss"), txtFont, Brushes.Cyan, CInt(0.97 * x) - d.ToString.Length * txtFont.Size / 1.5, 0)
        g.DrawString(d1, txtFont, Brushes.Cyan, CInt(0.5 * x) - 4 * txtFont.Size, 0)


        ' The graphics object is released, but the bitmap stays alive for GetImage.
        txtFont.Dispose() : LineC.Dispose()
        g.Dispose()
    End Sub

    Public Sub setDataTable(ByVal dt As DataTable)
        mArr.SetDataTable(dt)
        ' Spreads all rows across the width as BufferSize - 1 intervals. Example: 2048 rows over
        ' 204.7 s give 100 ms per interval. This must follow SetDataTable, which sets BufferSize
        ' to the row count. A single row has no interval and keeps the last one.
        If mArr.BufferSize > 1 Then TimeInterval = mArr.MaximumT.Subtract(mArr.MinimumT).TotalMilliseconds / (mArr.BufferSize - 1)
        ' The right-edge time starts at the earliest loaded sample, then the plot loop in Draw
        ' sets it to a series' newest time.
        d = mArr.MinimumT
        Draw()
    End Sub
    ''' <summary>
    ''' Read by Resize as divisor xLC - 1, so values below 2 do not give a usable grid.
    ''' </summary>
    Public Property x_LineCount() As Integer
        Get
            Return xLC
        End Get
        Set(ByVal Value As Integer)
            xLC = Value
        End Set
    End Property
    ''' <summary>
    ''' Minimum_Y and Maximum_Y bound the plotted value range and label both axes. They must differ.
    ''' </summary>
    Public Property Minimum_Y() As Integer
        Get
            Return Min
        End Get
        Set(ByVal Value As Integer)
            Min = Value
        End Set
    End Property
    Public Property Maximum_Y() As Integer
        Get
            Return Max
        End Get
        Set(ByVal Value As Integer)
            Max = Value
        End Set
    End Property
    ''' <summary>
    ''' Milliseconds per buffer slot. It sets the horizontal scale and the scale-bar label.
    ''' </summary>
    Public Property TimeInterval() As Double
        Get
            Return Interval
        End Get
        Set(ByVal Value As Double)
            Interval = Value
        End Set
    End Property
    Public Property TimeBegin() As Date
        Get
            Return d
        End Get
        Set(ByVal Value As Date)
            d = Value
        End Set
    End Property
    Private Property BufferSize() As Integer
        Get
            Return mArr.BufferSize
        End Get
        Set(ByVal value As Integer)
            mArr.BufferSize = value
        End Set
    End Property

    ''' <summary>
    ''' name is the field key given to AddVariable. Every point redraws the full bitmap.
    ''' </summary>
    Public Sub NewPoint(ByVal name As Integer, ByVal t As Date, ByVal v As Long)
        mArr.AddPoint(name, t, v)
        Draw()
    End Sub

    Public Sub Draw()
        Resize(Width, Height)
    End Sub

    ''' <summary>
    ''' The series gets the next free palette colour.
    ''' </summary>
    Public Sub AddVariable(ByVal ix As Integer, Optional ByVal name As String = "")
        mArr.AddCollection(ix, name)
    End Sub
    ''' <summary>
    ''' A palette colour passed here is marked taken, so automatic colours skip it.
    ''' </summary>
    Public Sub AddVariable(ByVal ix As Integer, ByVal color As System.Drawing.Color, Optional ByVal name As String = "")
        mArr.AddCollection(ix, color, name)
    End Sub


    ''' <summary>
    ''' Holds one MyArray ring per series, in slots reached by position or by field key through
    ''' hshTbl. It also hands out palette colours.
    ''' </summary>
    Private Class CollectionOfMyArray
        ''' <summary>
        ''' Starts with 11 slots and grows by 5 whenever every slot is filled.
        ''' </summary>
        Private pBuffer() As MyArray = New MyArray(10) {}
        Private bufSize As Integer
        ''' <summary>
        ''' Number of series registered, which is also the next free slot.
        ''' </summary>
        Private _InternalIndex As Integer = 0
        Private hshTbl As Hashtable
        ''' <summary>
        ''' Maps each palette colour to True while it has not been handed out.
        ''' </summary>
        Private hshColor As Hashtable
        ''' <summary>
        ''' The order here is the order in which colours are assigned automatically.
        ''' </summary>
        Private clr() As System.Drawing.Color = {Color.Red, Color.Fuchsia, Color.ForestGreen, Color.LightYellow, Color.Orange, _
                                                 Color.AliceBlue, Color.Lavender, Color.SpringGreen, Color.Aqua, Color.LightGreen, Color.Silver, Color.Gold, Color.Orchid, _
                                                 Color.AntiqueWhite, Color.Aquamarine, Color.Beige}

        Private Function Max(ByVal a As Date, ByVal b As Date) As Date
            If a > b Then Return a
            Return b
        End Function
        Private Function Min(ByVal a As Date, ByVal b As Date) As Date
            ' A default Date counts as unset, so the first comparison takes b.
            If a = Nothing Then Return b
            If a < b Then Return a
            Return b
        End Function

        ''' <summary>
        ''' Marks every palette colour free. It runs on construction and on each table load.
        ''' </summary>
        Private Sub setHstblColors()
            hshColor = New Hashtable
            For Each c As Color In clr
                hshColor.Add(c, True)
            Next
        End Sub
        ''' <summary>
        ''' Slot 0 gets a temporary ring only to read the default capacity. Count stays 0, and the
        ''' first AddCollection replaces it.
        ''' </summary>
        Public Sub New()
            setHstblColors()
            hshTbl = New Hashtable
            pBuffer(0) = New MyArray
            bufSize = pBuffer(0).Buffer
        End Sub

        ''' <summary>
        ''' The getter returns the first free palette colour and marks it taken, or returns Cyan
        ''' once all 16 are used. The setter marks a palette colour taken.
        ''' </summary>
        Private Property ColorServer() As System.Drawing.Color
            Get
                Dim c As System.Drawing.Color
                For Each c In clr
                    If hshColor.Item(c) Then
                        hshColor.Item(c) = False
                        Return c
                    End If
                Next
                Return Color.Cyan
            End Get
            Set(ByVal Value As System.Drawing.Color)
                If hshColor.Contains(Value) Then
                    If hshColor.Item(Value) Then hshColor.Item(Value) = False
                End If
            End Set
        End Property

        Public Sub AddPoint(ByVal name As Integer, ByVal t As Date, ByVal l As Long)
            pBuffer(hshTbl.Item(name)).Add(t, l)
        End Sub

        Public Function AddCollection(ByVal ix As Integer, Optional ByVal Name As String = "") As MyArray
            Return AddCollection(ix, ColorServer, Name)
        End Function
        ''' <summary>
        ''' Hashtable.Add throws on a key already registered, before a new slot is filled.
        ''' </summary>
        Public Function AddCollection(ByVal ix As Integer, ByVal clr As System.Drawing.Color, Optional ByVal Name As String = "") As MyArray
            Dim k As Integer = UBound(pBuffer)
            If _InternalIndex > k Then ReDim Preserve pBuffer(k + 5)


            hshTbl.Add(ix, _InternalIndex)

            pBuffer(_InternalIndex) = New MyArray
            pBuffer(_InternalIndex).Field = ix
            pBuffer(_InternalIndex).Name = Name
            pBuffer(_InternalIndex).Color = clr
            ColorServer = clr
            AddCollection = pBuffer(_InternalIndex)
            _InternalIndex += 1
        End Function

        ''' <summary>
        ''' Setting it resizes every registered ring to the same capacity.
        ''' </summary>
        Public Property BufferSize() As Integer
            Get
                Return bufSize
            End Get
            Set(ByVal Value As Integer)
                bufSize = Value
                Dim i As Integer
                For i = 0 To Count - 1
                    pBuffer(i).Buffer = Value
                Next
            End Set
        End Property


        Default Public ReadOnly Property Collection(ByVal i As Integer) As MyArray
            Get
                Return pBuffer(i)
            End Get
        End Property


        ''' <summary>
        ''' Looks a series up by its field key, while the default property uses the slot position.
        ''' </summary>
        Public ReadOnly Property Field(ByVal i As Integer) As MyArray
            Get
                Return pBuffer(hshTbl.Item(i))
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return _InternalIndex
            End Get
        End Property

        ''' <summary>
        ''' Element 0 of each ring is its oldest point, so this is the earliest first sample across
        ''' the series.
        ''' </summary>
        Public ReadOnly Property MinimumT() As Date
            Get
                Dim T As Date
                Dim k As Integer
                For k = 0 To Count - 1
                    T = Min(T, pBuffer(k)(0).t)
                Next
                Return T
            End Get
        End Property

        ''' <summary>
        ''' The last element of each ring is its newest point. A default Date is below any real
        ''' time, so the first series sets T.
        ''' </summary>
        Public ReadOnly Property MaximumT() As Date
            Get
                Dim T As Date
                Dim k As Integer
                For k = 0 To Count - 1
                    T = Max(T, pBuffer(k)(pBuffer(k).Count - 1).t)
                Next
                Return T
            End Get
        End Property


        ''' <summary>
        ''' Clears the slots but keeps the array at its current size.
        ''' </summary>
        Private Sub NewBuffer()
            _InternalIndex = 0
            For i = 0 To UBound(pBuffer)
                pBuffer(i) = Nothing
            Next
        End Sub

        ''' <summary>
        ''' A time column's value as a Date: a TimeSpan, or a UInt32 or UInt64 count of milliseconds,
        ''' is taken as that long after Date's start.
        ''' </summary>
        Private Shared Function ToTime(ByVal v As Object) As Date
            If TypeOf v Is TimeSpan Then Return Date.MinValue.Add(v)
            If TypeOf v Is UInt32 OrElse TypeOf v Is UInt64 Then Return Date.MinValue.AddMilliseconds(v)
            ' Any other value, such as a DateTime cell, is converted to Date implicitly.
            Return v
        End Function

        ''' <summary>
        ''' Replaces all series with the table's columns. Column 0 supplies the times, and each
        ''' numeric column after it becomes a series. An empty table leaves no series.
        ''' </summary>
        Public Sub SetDataTable(ByVal dt As DataTable)
            Me.NewBuffer()
            hshTbl = New Hashtable
            setHstblColors()
            Dim i, j, k(10) As Integer, col0 As Integer = 0
            If dt.Rows.Count < 1 Then Return
            ' A time-typed first column goes on to the load. A numeric, Char, Guid or String first
            ' column stops it with no series.
            Select Case dt.Columns(0).DataType
                Case Type.GetType("System.DateTime"), _
                    Type.GetType("System.TimeSpan"), _
                    Type.GetType("System.UInt32"), _
                    Type.GetType("System.UInt64")
                Case Type.GetType("System.Boolean"), _
                    Type.GetType("System.Byte"), _
                    Type.GetType("System.Decimal"), _
                    Type.GetType("System.Double"), _
                    Type.GetType("System.Int16"), _
                    Type.GetType("System.Int32"), _
                    Type.GetType("System.Int64"), _
                    Type.GetType("System.SByte"), _
                    Type.GetType("System.Single"), _
                    Type.GetType("System.UInt16")
                    Return
                Case Type.GetType("System.Char"), _
                    Type.GetType("System.Guid"), _
                    Type.GetType("System.String")
                    Return
            End Select
            ' Time-typed and text data columns are skipped. Only the numeric types become series.
            For i = 1 To dt.Columns.Count - 1
                Select Case dt.Columns(i).DataType
                    Case Type.GetType("System.DateTime"), _
                        Type.GetType("System.TimeSpan"), _
                        Type.GetType("System.UInt32"), _
                        Type.GetType("System.UInt64")
                    Case Else
                        Select Case dt.Columns(i).DataType
                            Case Type.GetType("System.Boolean"), _
                                Type.GetType("System.Byte"), _
                                Type.GetType("System.Decimal"), _
                                Type.GetType("System.Double"), _
                                Type.GetType("System.Int16"), _
                                Type.GetType("System.Int32"), _
                                Type.GetType("System.Int64"), _
                                Type.GetType("System.SByte"), _
                                Type.GetType("System.Single"), _
                                Type.GetType("System.UInt16")
                                Dim imyArr As MyArray
                                ' The key is the column index, so Field(i) returns column i's
                                ' series.
                                imyArr = Me.AddCollection(i)
                                imyArr.Name = dt.Columns(i).ColumnName
                                ' Tables longer than the default 1024 rows get a larger ring so
                                ' that no row is overwritten. A null cell gives no point.
                                If dt.Rows.Count > 1024 Then imyArr.Buffer = dt.Rows.Count
                                For j = 0 To dt.Rows.Count - 1
                                    If Not IsDBNull(dt.Rows(j)(i)) Then imyArr.Add(ToTime(dt.Rows(j)(0)), dt.Rows(j)(i))
                                Next
                                imyArr = Nothing
                            Case Type.GetType("System.Char"), _
                                 Type.GetType("System.Guid"), _
                                 Type.GetType("System.String")
                            Case Else
                        End Select
                End Select
            Next
            ' Sets every ring's capacity to the row count. Example: a 500-row table shrinks each
            ' ring from 1024 to 500.
            BufferSize = dt.Rows.Count
        End Sub


        ''' <summary>
        ''' A ring buffer of time/value points. Once it is full, each Add overwrites the oldest
        ''' point, and index 0 always reads the oldest point stored.
        ''' </summary>
        Public Class MyArray
            ''' <summary>
            ''' Capacity, 1024 by default.
            ''' </summary>
            Private pBuffer As Integer = 1024
            Private PArray(pBuffer - 1) As p
            ''' <summary>
            ''' Write counter. It counts up from 0 and, once the ring is full, stays between Buffer
            ''' and 2 * Buffer.
            ''' </summary>
            Private i As Integer
            Private O As Byte = 0
            Private pname As String
            Private pField As Integer
            Private pColor As System.Drawing.Color
            Structure p
                Dim t As Date
                Dim val As Long
            End Structure

            ''' <summary>
            ''' Storage position of the oldest point: 0 until the ring fills, then the next write
            ''' position. Example: Buffer 4 after 6 adds gives 2, so logical index 3 maps to (2 + 3)
            ''' Mod 4 = 1, the newest point.
            ''' </summary>
            Private ReadOnly Property Virtual_0() As Integer
                Get
                    Dim m As Integer
                    If i < Buffer Then Return 0
                    m = i Mod Buffer
                    Return m
                End Get
            End Property

            Public Sub New()
                i = 0
            End Sub

            Default Public Property IData(ByVal index As Integer) As p
                Get
                    Return PArray((Virtual_0 + index) Mod Buffer)
                End Get
                Set(ByVal Value As p)
                    ' Indexes above Count throw.
                    If index > Count Then Throw New System.Data.InvalidConstraintException("Index outside array range")
                    PArray((Virtual_0 + index) Mod Buffer) = Value
                End Set
            End Property


            Public Property Name() As String
                Get
                    Return pname
                End Get
                Set(ByVal Value As String)
                    pname = Value
                End Set
            End Property
            Public Property Field() As Integer
                Get
                    Return pField
                End Get
                Set(ByVal Value As Integer)
                    pField = Value
                End Set
            End Property
            Public Property Color() As System.Drawing.Color
                Get
                    Return pColor
                End Get
                Set(ByVal Value As System.Drawing.Color)
                    pColor = Value
                End Set
            End Property

            ''' <summary>
            ''' CLng rounds fractional values and turns True into -1.
            ''' </summary>
            Sub Add(ByVal t As Date, ByVal v As ValueType)
                Dim pr As p
                pr.t = t
                pr.val = CLng(v)
                PArray(i Mod Buffer) = pr
                i += 1

                ' Pulling i back from 2 * Buffer to Buffer keeps i Mod Buffer the same and bounds
                ' the counter.
                If i = Buffer * 2 Then
                    i = Buffer
                End If
            End Sub

            ''' <summary>
            ''' The number of stored points, capped at capacity.
            ''' </summary>
            ReadOnly Property Count() As Integer
                Get
                    Return IIf(i >= pBuffer, pBuffer, i)
                End Get
            End Property

            Property Buffer() As Integer
                Get
                    Return pBuffer
                End Get
                Set(ByVal value As Integer)
                    ' ReDim Preserve keeps existing entries at their storage positions and leaves
                    ' i unchanged.
                    pBuffer = value
                    ReDim Preserve PArray(value - 1)
                End Set
            End Property
        End Class

    End Class


End Class
