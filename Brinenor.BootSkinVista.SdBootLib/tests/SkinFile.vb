Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' Builds .sdboot files for the tests of both parts: the header, then the WIM zipped as one
''' entry and encrypted with the library's own cipher.
''' </summary>
Public Module SkinFile
    ''' <summary>
    ''' Writes the header first, then the zipped and encrypted WIM to the same stream, and returns
    ''' path so callers can pass it straight on.
    ''' </summary>
    Public Function Build(ByVal path As String, ByVal title As String, ByVal author As String, ByVal wim As Byte()) As String
        Dim png As New MemoryStream()
        Using preview As New Bitmap(8, 6)
            preview.SetPixel(0, 0, Color.Red)
            preview.Save(png, ImageFormat.Png)
        End Using

        Using stream As New FileStream(path, FileMode.Create)
            ' Disposing the header after writing leaves the file stream open for the payload.
            Using header As New BootSkinHeader(title, author, Image.FromStream(png))
                header.WriteToStream(stream)
            End Using

            Dim library As Type = GetType(SdBootLib)
            ' The private setup method runs before the private cypher field is read, so the
            ' encryptor comes from the library's own cipher.
            library.GetMethod("EnsureCryptography", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
            Dim cypher = CType(library.GetField("cypher", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), SymmetricAlgorithm)

            ' Disposing the zip stream finishes the archive and closes the CryptoStream, which
            ' writes the final encrypted block.
            Using zip As New ZipOutputStream(New CryptoStream(stream, cypher.CreateEncryptor(), CryptoStreamMode.Write))
                ' The WIM is stored as a single entry named boot.wim.
                zip.PutNextEntry(New ZipEntry("boot.wim"))
                zip.Write(wim, 0, wim.Length)
            End Using
        End Using
        Return path
    End Function
End Module
