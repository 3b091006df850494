Imports System
Imports System.IO
Imports System.IO.Compression
Imports System.Security
Imports System.Security.Cryptography
Imports System.Text
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Drawing
Imports System.Reflection

Public Module SdBootLib
    Private Const szJalmetroCopyright As String = "Copyright © Jalmetro Corporation"

    Private secretKey(15) As Byte
    Private secretIV(15) As Byte

    Private cypher As RijndaelManaged

#Region "Private methods"
    ''' <summary>
    ''' Set up crypto information
    ''' </summary>
    Private Sub EnsureCryptography()
        If (Not (cypher Is Nothing)) Then
            Return
        End If

        cypher = New RijndaelManaged()
        cypher.BlockSize = 128 'AES block length
        cypher.KeySize = 128
        cypher.Mode = CipherMode.CBC
        cypher.Padding = PaddingMode.ISO10126

        '' No, we aren't doing it right. But we don't care to.
        Dim ascii As Byte() = System.Text.Encoding.ASCII.GetBytes(szJalmetroCopyright)

        Dim i As Byte = 0
        While (i <= 15)
            secretKey(i) = ascii(i) + i
            i += 1
        End While

        i = 16
        While (i <= 31)
            secretIV(i - 16) = ascii(i) + i
            i += 1
        End While

        cypher.Key = secretKey
        cypher.IV = secretIV
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Get information about an SdBoot file.
    ''' </summary>
    ''' <param name="sdBootFilePath">The path provided.</param>
    ''' <exception cref="FormatException">The file specified does not follow the SdBoot format</exception>
    ''' <returns>Returns the header information for an SdBoot file.</returns>
    ''' <remarks>
    ''' <par>This method can throw other exceptions as well, but the documentation will not show that.</par>
    ''' </remarks>
    ''' <example>
    '''   <code>
    '''     Dim header As BootSkinHeader
    '''     Try
    '''        header = GetHeader(someFile)
    '''     Catch exception As FormatException
    '''        ' Do something
    '''     End Try
    '''   </code>
    ''' </example>
    Public Function GetHeader(ByVal sdBootFilePath As String) As BootSkinHeader
        Try
            Using memoryStream = New MemoryStream()

                Using fileStream = New FileStream(sdBootFilePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                    Dim result = fileStream.ReadByte()

                    While (-1 <> result)
                        memoryStream.WriteByte(Convert.ToByte(result))
                        result = fileStream.ReadByte()
                    End While
                End Using

                memoryStream.Seek(0, SeekOrigin.Begin)

                Dim bsh As New BootSkinHeader()
                Try
                    bsh.ReadFromStream(memoryStream)
                Catch exception As Exception
                    Throw New FormatException(String.Format("File {0} does not match expected format.", sdBootFilePath))
                End Try

                Return bsh
            End Using
        Catch exception As Exception
            Throw exception
        End Try
    End Function

    ''' <summary>
    ''' Unpack the WIM file from an SDBoot file.
    ''' </summary>
    ''' <param name="sdBootFilePath">The path provided.</param>
    ''' <returns>Returns the file name of a temp file.</returns>
    ''' <exception cref="FormatException">The file specified does not follow the SdBoot format.</exception>
    ''' <remarks>
    ''' <par>This method can throw other exceptions as well, but the documentation will not show that.</par>
    ''' </remarks>
    ''' <example>
    '''    <code>
    '''      UnPackWim(filename)
    '''    </code>
    ''' </example>
    Public Function UnPackWim(ByVal sdBootFilePath As String) As String
        Try
            Using packedData = New MemoryStream()

                Using fsSourceStream = New FileStream(sdBootFilePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                    Dim result = fsSourceStream.ReadByte()

                    While (-1 <> result)
                        packedData.WriteByte(Convert.ToByte(result))
                        result = fsSourceStream.ReadByte()
                    End While
                End Using

                packedData.Seek(0, SeekOrigin.Begin)

                Try

                    Using bsh As New BootSkinHeader()
                        bsh.ReadFromStream(packedData)
                    End Using
                Catch exception As FormatException
                    Throw New FormatException(String.Format("File {0} does not match expected format.", sdBootFilePath))
                End Try

                Dim tempZipFile = Path.GetTempFileName()
                Dim tempWimFile = Path.GetTempFileName()

                Try
                    Using binReader = New BinaryReader(packedData)
                        Using decryptedStream = New MemoryStream(binReader.ReadBytes(CInt(binReader.BaseStream.Length - binReader.BaseStream.Position)), False)
                            Using bootZipFile = New FileStream(tempZipFile, FileMode.Truncate, FileAccess.Write, FileShare.None)

                                EnsureCryptography()

                                Using decrypt = New CryptoStream(bootZipFile, cypher.CreateDecryptor(), CryptoStreamMode.Write)
                                    decryptedStream.WriteTo(decrypt)
                                End Using
                            End Using
                        End Using
                    End Using

                    Using inputZip = New FileStream(tempZipFile, FileMode.Open, FileAccess.Read, FileShare.None)
                        Using wim = New FileStream(tempWimFile, FileMode.OpenOrCreate, FileAccess.Write, FileShare.None)

                            Using zipWim = New ZipInputStream(inputZip)
                                zipWim.GetNextEntry()

                                Dim datum = zipWim.ReadByte()

                                While (-1 <> datum)
                                    wim.WriteByte(Convert.ToByte(datum))
                                    datum = zipWim.ReadByte()
                                End While
                                zipWim.CloseEntry()
                            End Using
                        End Using
                    End Using
                Catch
                    ' A failed decryption or unzip leaves no temp file behind.
                    File.Delete(tempZipFile)
                    File.Delete(tempWimFile)
                    Throw
                End Try

                File.Delete(tempZipFile)

                Return tempWimFile
            End Using
        Catch exception As Exception
            Throw exception
        End Try
    End Function
#End Region
End Module
