Imports System.IO
Imports System.Drawing

Public Class BootSkinHeader
    Implements IDisposable

#Region "Instance variables"
    Private _previewImage As Image = Nothing
    Private _title As String = String.Empty
    Private _author As String = String.Empty
#End Region

#Region "Constructors"
    Public Sub New()
        '' Do nothing
    End Sub

    Public Sub New(ByVal title As String, ByVal author As String, ByVal previewImage As Image)
        _title = title
        _author = author
        _previewImage = previewImage
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets or sets Author
    ''' </summary>
    Public Property Author() As String
        Get
            Return _author
        End Get
        Set(ByVal Value As String)
            _author = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets Title
    ''' </summary>
    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets PreviewImage
    ''' </summary>
    Public Property PreviewImage() As Image
        Get
            Return _previewImage
        End Get
        Set(ByVal Value As Image)
            _previewImage = Value
        End Set
    End Property
#End Region

#Region "Public functions"
    ''' <summary>
    ''' Creates a minimal SdBoot header at the start of a stream.
    ''' </summary>
    ''' <remarks>
    ''' <code>
    ''' Dim fooStream As New FileStream(outputFile, FileMode.Create)
    ''' Dim bootHeader As New BootSkinHeader()
    ''' bootHeader.Title = "<Title>"
    ''' bootHeader.Author = "<Author>"
    ''' bootHeader.PreviewImage = Bitmap.FromFile(previewImage)
    ''' bootHeader.WriteToStream(fooStream)
    ''' ' Copy SdBoot payload following header information
    ''' </code>
    ''' </remarks>
    Public Sub WriteToStream(ByVal stream As Stream)
        ' 42 53 56 - "BSV" in ASCII
        stream.WriteByte(Convert.ToByte("B"c))
        stream.WriteByte(Convert.ToByte("S"c))
        stream.WriteByte(Convert.ToByte("V"c))

        stream.WriteByte(&H1)

        Dim c As Char
        If (Not (_title Is Nothing)) Then
            stream.WriteByte(Convert.ToByte(_title.Length))
            Dim i As Integer = 0
            While (i < _title.Length)
                c = _title.Chars(i)
                stream.WriteByte(Convert.ToByte(c))
                i += 1
            End While
        Else
            stream.WriteByte(&H0)
        End If

        If (Not (_author Is Nothing)) Then
            stream.WriteByte(Convert.ToByte(_author.Length))
            Dim i As Integer = 0
            While (i < _author.Length)
                c = _author.Chars(i)
                stream.WriteByte(Convert.ToByte(c))
                i += 1
            End While
        Else
            stream.WriteByte(&H0)
        End If

        Dim memoryStream As MemoryStream = New MemoryStream()

        Try
            _previewImage.Save(memoryStream, _previewImage.RawFormat)

            Dim byteLength As Byte() = BitConverter.GetBytes(memoryStream.Length)
            stream.Write(byteLength, 0, byteLength.Length)

            memoryStream.WriteTo(stream)
        Finally
            If (Not (memoryStream Is Nothing)) Then
                memoryStream.Dispose()
            End If
        End Try
    End Sub

    '''<summary>
    '''Reads a minimal SdBoot header at the start of a stream.
    '''</summary>
    '''<remarks>
    '''<code>
    '''Dim fooStream As New FileStream(outputFile, FileMode.Open)
    '''Dim bootHeader As New BootSkinHeader()
    '''bootHeader.ReadFromStream(fooStream)
    '''</code>
    '''</remarks>
    Public Sub ReadFromStream(ByVal stream As Stream)
        Dim c As Char = Convert.ToChar(stream.ReadByte())
        If ("B"c <> c) Then
            Throw New FormatException()
        End If
        c = Convert.ToChar(stream.ReadByte())
        If ("S"c <> c) Then
            Throw New FormatException()
        End If
        c = Convert.ToChar(stream.ReadByte())
        If ("V"c <> c) Then
            Throw New FormatException()
        End If

        Dim formatVersion As Integer = stream.ReadByte()
        If ((&H1) <> formatVersion) Then
            Throw New FormatException()
        End If

        Dim nTitleBytes As Integer = stream.ReadByte()

        _title = String.Empty
        If (nTitleBytes > 0) Then
            Dim j As Integer = 0
            While (j < nTitleBytes)
                _title &= Convert.ToChar(stream.ReadByte())
                j += 1
            End While
        End If

        Dim nAuthorBytes As Integer = stream.ReadByte()

        _author = String.Empty
        If (nAuthorBytes > 0) Then
            Dim j As Integer = 0
            While (j < nAuthorBytes)
                _author &= Convert.ToChar(stream.ReadByte())
                j += 1
            End While
        End If

        Dim dataLengthByte = New Byte(8) {}

        stream.Read(dataLengthByte, 0, 8)

        Dim imageLength = BitConverter.ToInt64(dataLengthByte, 0)

        If (imageLength < 0 OrElse imageLength >= Integer.MaxValue) Then
            Throw New FormatException()
        End If

        If (stream.CanSeek AndAlso imageLength > stream.Length - stream.Position) Then
            Throw New FormatException()
        End If

        Dim imageBuffer = New Byte(CInt(imageLength)) {}

        stream.Read(imageBuffer, 0, CInt(imageLength))

        Dim memoryStream As MemoryStream = New MemoryStream(imageBuffer)

        ' The image reads from its stream for its whole life, so the stream is closed only when
        ' no image is made.
        Try
            _previewImage = Image.FromStream(memoryStream)
        Catch
            If (Not (memoryStream Is Nothing)) Then
                memoryStream.Dispose()
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Dispose the object
    ''' </summary>
    ''' <remarks>
    ''' Following the Microsoft's guidelines.
    ''' </remarks>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        If (Not (_previewImage Is Nothing)) Then
            _previewImage.Dispose()
        End If
    End Sub
#End Region
End Class
