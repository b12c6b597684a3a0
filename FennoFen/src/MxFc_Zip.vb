Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Checksums
Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem

Module MxFc_Zip

    ''' <summary>
    ''' Extracts every entry of Update\&lt;VersionServer&gt;\Zip\SetupBioSign.zip under Ruta into
    ''' that same Zip folder, overwriting files of the same name. Folder paths inside the archive
    ''' are dropped, so two entries with the same file name in different folders end up as one file,
    ''' holding the later entry.
    ''' </summary>
    Public Sub Descomprimir(ByVal VersionServer As String, ByVal Ruta As String, Optional ByVal eliminar As Boolean = False, Optional ByVal renombrar As Boolean = False)
        Dim strRutaArchivoAComprimir As String
        strRutaArchivoAComprimir = Ruta + "\Update\" + VersionServer + "\Zip\SetupBioSign.zip"
        Dim RutaArchivoAComprimir As String

        If Not strRutaArchivoAComprimir.ToLower.EndsWith(".zip") Then
            RutaArchivoAComprimir = Directory.GetFiles(strRutaArchivoAComprimir, "*.zip")(0)
        Else
            RutaArchivoAComprimir = strRutaArchivoAComprimir
        End If
        Using zipInputStream As New ZipInputStream(File.OpenRead(RutaArchivoAComprimir))
        Dim theEntry As ZipEntry = zipInputStream.GetNextEntry()
        Dim data As Byte()
        While Not theEntry Is Nothing
            Dim size As Integer

            Dim TRutaDestino As String
            TRutaDestino = Ruta + "\Update\" + VersionServer + "\Zip\" + Path.GetFileName(theEntry.Name)

            Dim streamWriter As FileStream
            Try
                ' A missing folder is created and the create is retried once; any other IO error
                ' propagates.
                streamWriter = File.Create(TRutaDestino)
            Catch exdir As System.IO.DirectoryNotFoundException
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(TRutaDestino))
                streamWriter = File.Create(TRutaDestino)
            End Try
            Try
            ' VB array bounds are inclusive, so this buffer holds 2049 bytes.
            ReDim data(2048)
            Do
                ' Read returns 0 at the end of the current entry, not of the archive; GetNextEntry
                ' then moves on.
                size = zipInputStream.Read(data, 0, data.Length)
                If size > 0 Then
                    streamWriter.Write(data, 0, size)
                Else
                    Exit Do
                End If
            Loop
            Finally
                streamWriter.Close()
            End Try
            theEntry = zipInputStream.GetNextEntry()
        End While

        zipInputStream.Close()
        End Using

        ' Copiar el archivo zip con extension ".descomprimido" para su uso en la comparacion de versiones
        If renombrar = True Then
            ' File.Copy without overwrite throws IOException when a ".descomprimido" copy already
            ' exists. It runs before the delete, which would otherwise remove its source.
            File.Copy(RutaArchivoAComprimir, RutaArchivoAComprimir + ".descomprimido")
        End If
        If eliminar = True Then
            File.Delete(RutaArchivoAComprimir)
        End If

    End Sub
 
    ''' <summary>
    ''' Returns Nothing when the file is missing. Otherwise it returns an in-memory zip holding one
    ''' entry, named by the file name alone and compressed at level 5 of 0 to 9.
    ''' </summary>
    Public Function ComprimirArchivo(ByVal Filename As String) As Byte()

        Dim FF As Long
        Dim BytesData() As Byte
        Dim MemStm As System.IO.MemoryStream
        Dim ZipStm As ZipOutputStream
        Dim Entry As ZipEntry
        ' Check that the file exists.
        If System.IO.File.Exists(Filename) = False Then
            Return Nothing
        End If
        ' Read the file into BytesData.
        FF = FileSystem.FileLen(Filename)
        ' An upper bound of FF - 1 gives exactly FF bytes: a 10-byte file gives BytesData(9), ten
        ' elements. An empty file gives an upper bound of -1, an empty array. A file longer than
        ' Integer.MaxValue bytes overflows CInt.
        ReDim BytesData(CInt(FF - 1))
        ' Opened for reading only, sharing read and write, so a read-only file, or one another
        ' process holds for writing, can still be read.
        With New System.IO.FileStream(Filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            .Read(BytesData, 0, BytesData.Length)
            .Close()
        End With
        ' Create an empty output MemoryStream and ZipOutputStream.
        MemStm = New System.IO.MemoryStream
        ZipStm = New ZipOutputStream(MemStm)
        ' Set the compression level. It can be 0 (store only) to 9.
        ZipStm.SetLevel(5) ' 0-9, 9 being the highest level of compression
        ' Create a new ZipEntry.
        Entry = New ZipEntry(IO.Path.GetFileName(Filename))
        ' Add it to the ZipOutputStream.
        ZipStm.PutNextEntry(Entry)
        ' Write bytes from input file to the ZipOutputStream.
        ZipStm.Write(BytesData, 0, BytesData.Length)
        ' Finish writing and close the stream.
        ZipStm.Finish()
        ZipStm.Close()
        ' Finish writes the archive's central directory. ToArray still works on a closed
        ' MemoryStream, so it can follow ZipStm.Close.
        ComprimirArchivo = MemStm.ToArray()
        ' Release resources.
        ZipStm = Nothing
        MemStm.Close()
        MemStm = Nothing
    End Function
     
End Module
