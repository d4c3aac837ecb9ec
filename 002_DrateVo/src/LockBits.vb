Imports System.Drawing.Imaging

''' <summary>
''' Locks a bitmap region for direct memory access until disposed. There is no finalizer, so an
''' instance that is never disposed leaves the bitmap locked.
''' </summary>
Public Class LockBits
    Implements System.IDisposable

    Public ReadOnly Property Data As BitmapData
        Get
            Return Me._Data
        End Get
    End Property
    Private _Data As System.Drawing.Imaging.BitmapData

    Public ReadOnly Property ByteCount As Integer
        Get
            Return Me._ByteCount
        End Get
    End Property
    Private _ByteCount As Integer

    ''' <summary>
    ''' Liefert die Anzahl an Bytes, welche eine Zeile im Bild einnimmt.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Für nähere Informationen siehe die Zeilenbreite von System.Drawing.Imaging.BitmapData.Stride.</remarks>
    Public ReadOnly Property Stride As Integer
        <System.Diagnostics.DebuggerStepThrough>
        Get
            Return Me._Stride
        End Get
    End Property
    Private _Stride As Integer

    ''' <summary>
    ''' Gibt an, ob die Pixel im Array von oben bespeichert werden.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsTopDownScan As Boolean
        <System.Diagnostics.DebuggerStepThrough>
        Get
            Return Me._IsTopDownScan
        End Get
    End Property
    Private _IsTopDownScan As Boolean

    Public ReadOnly Property BitsPerPixel As Integer
        <System.Diagnostics.DebuggerStepThrough>
        Get
            Return Me._BitsPerPixel
        End Get
    End Property
    Private _BitsPerPixel As Integer

    ''' <summary>
    ''' Enthält die Anzahl an Bytes, welche zum Speichern eines Pixel notwendig sind.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BytesPerPixel As Integer
        <System.Diagnostics.DebuggerStepThrough>
        Get
            Return Me._BytesPerPixel
        End Get
    End Property
    Private _BytesPerPixel As Integer

    Public Sub New(ByVal Bitmap As System.Drawing.Bitmap, ByVal LockedRectangle As System.Drawing.Rectangle, ByVal LockMode As System.Drawing.Imaging.ImageLockMode, ByVal Format As System.Drawing.Imaging.PixelFormat)
        If Bitmap Is Nothing Then Throw New System.ArgumentNullException("Bitmap")

        Me._Bitmap = Bitmap
        ' The Bitmap check runs first. If LockBits throws, no instance exists and nothing
        ' stays locked.
        Me._Data = Me._Bitmap.LockBits(LockedRectangle, LockMode, Format)
        ' Stride includes row padding to four bytes: 10 pixels at 24 bits give a stride of 32,
        ' so 5 rows make 160 bytes. A negative stride marks a bottom-up bitmap.
        Me._ByteCount = Math.Abs(Me.Data.Stride) * Me.Data.Height
        Me._Stride = Math.Abs(Me.Data.Stride)
        Me._IsTopDownScan = Me.Data.Stride >= 0
        Me._BitsPerPixel = System.Drawing.Image.GetPixelFormatSize(Format)
        ' Integer division: 24 bits give 3, while formats under 8 bits give 0.
        Me._BytesPerPixel = Me.BitsPerPixel \ 8
    End Sub

    Private Function GetRequiredArraySize(StructSize As Integer) As Integer
        ' Ceiling division: 160 bytes give 40 ints, and 10 bytes give 3.
        Dim result As Integer = Me.ByteCount \ StructSize
        If Me.ByteCount Mod StructSize <> 0 Then result += 1
        Return result
    End Function

    ''' <summary>
    ''' Erstellt ein Array von Bytes, welche für den gesperrten Bereich benötigt werden. Diese Methode nimmt die Indexbeschränkungen in keinerlei Weise Rücksicht.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateEmptyByteArray() As Byte()
        Return New Byte(Me.ByteCount - 1) {}
    End Function

    ''' <summary>
    ''' Erstellt ein Array von ganzzahligen 32-Bit-Zahlen, welche für den gesperrten Bereich benötigt werden. Im Fall, dass der Bildbereich nicht Teiler von vier ist, wird die kürzere Zeile auf die nächsthöhere Zahl aufgerundet.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateEmptyInt32Array() As Integer()
        Return New Integer(Me.GetRequiredArraySize(4) - 1) {}
    End Function

    ''' <summary>
    ''' Erstellt ein Array von Bytes und quetscht den gesperrten Bereich durch diesen.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CopyToByteArray() As Byte()
        ' Copies the whole locked buffer, row padding included.
        Dim result As Byte() = New Byte(Me.ByteCount - 1) {}
        System.Runtime.InteropServices.Marshal.Copy(Me.Data.Scan0, result, 0, Me.ByteCount)
        Return result
    End Function

    ''' <summary>
    ''' Erstellt ein Array von ganzzahligen 32-Bit-Zahlen und quetscht den gesperrten Bereich durch dieses. Im Fall, dass der Bildbereich nicht Teiler von vier ist, wird die kürzere Zeile auf die nächsthöhere Zahl aufgerundet.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CopyToInt32Array() As Integer()
        Dim Length As Integer = Me.GetRequiredArraySize(4)
        Dim result As Integer() = New Integer(Me.GetRequiredArraySize(4) - 1) {}
        System.Runtime.InteropServices.Marshal.Copy(Me.Data.Scan0, result, 0, Length)
        Return result
    End Function

    ''' <summary>
    ''' Quetscht den gesperrten Bereich durch das angegebene Array.
    ''' </summary>
    ''' <param name="Bytes">Ein Byte-Array, dessen Größe mit der angeforderten übereinstimmt.</param>
    ''' <remarks></remarks>
    Public Sub CopyToByteArray(ByVal Bytes() As Byte)
        ' Bytes must hold at least ByteCount elements.
        System.Runtime.InteropServices.Marshal.Copy(Me.Data.Scan0, Bytes, 0, Me.ByteCount)
    End Sub

    ''' <summary>
    ''' Quetscht den gesperrten Bereich durch das angegebene Array.
    ''' </summary>
    ''' <param name="Ints">Ein Array ganzer Zahlen, dessen Größe mit der angeforderten übereinstimmt.</param>
    ''' <remarks></remarks>
    Public Sub CopyToInt32Array(ByVal Ints() As Integer)
        ' Ints must hold at least GetRequiredArraySize(4) elements.
        System.Runtime.InteropServices.Marshal.Copy(Me.Data.Scan0, Ints, 0, Me.GetRequiredArraySize(4))
    End Sub

    Public Sub CopyFromByteArray(ByVal Source As Byte())
        ' Writes into the locked memory. The bitmap changes only if the lock mode allows
        ' writing.
        System.Runtime.InteropServices.Marshal.Copy(Source, 0, Me.Data.Scan0, Me.ByteCount)
    End Sub

    Public Sub CopyFromInt32Array(ByVal Source As Integer())
        System.Runtime.InteropServices.Marshal.Copy(Source, 0, Me.Data.Scan0, Me.GetRequiredArraySize(4))
    End Sub

    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Unlocks only on the first explicit Dispose, and later calls do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                Me.Bitmap.UnlockBits(Me.Data)
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private _Bitmap As System.Drawing.Bitmap
    Public ReadOnly Property Bitmap As System.Drawing.Bitmap
        Get
            Return Me._Bitmap
        End Get
    End Property
End Class
