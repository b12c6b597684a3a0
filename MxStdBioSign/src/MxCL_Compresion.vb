Imports System
Imports System.IO
Imports System.Data
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams

''' <summary>
''' Packs a DataSet into ZIP bytes and unpacks them again. Both decompress functions read only the
''' first ZIP entry, which matches the single entry CompressDataSet writes.
''' </summary>
Public Module MxCL_Compresion
    ''' <summary>
    ''' Ds is only read. The result is a ZIP archive holding one entry whose content is the DataSet
    ''' XML with its schema inline, so the decompress side can rebuild tables and column types from
    ''' the bytes alone.
    ''' </summary>
    Public Function CompressDataSet(ByRef Ds As DataSet) As Byte()

        Dim byteSerializeData() As Byte
        Dim InputS As New MemoryStream
        Dim OutPutS As New MemoryStream
        Dim ZipS As ZipOutputStream

        ' WriteSchema puts the xs:schema block ahead of the rows. Both GestionDataSet and
        ' ReadSchema on the decompress side depend on that block being present.
        Ds.WriteXml(InputS, XmlWriteMode.WriteSchema)
        byteSerializeData = InputS.ToArray()

        'Comprimir
        ZipS = New ZipOutputStream(OutPutS)
        ' Level 5 is a middle setting on SharpZipLib's 0 to 9 scale, trading speed against size.
        ZipS.SetLevel(5)
        Dim ZipE As New ZipEntry("DataSet.xml")    'Creamos la entrada en el

        ZipS.PutNextEntry(ZipE)             '.zip y le pasamos el archivo
        ZipS.Write(byteSerializeData, 0, byteSerializeData.Length)
        ' Finish writes the ZIP central directory. Close also closes OutPutS, but
        ' MemoryStream.ToArray still returns the contents of a closed stream, so reading the bytes
        ' afterwards works.
        ZipS.Finish()
        ZipS.Close()
        'Devuelve los bytes escritos en el stream base.

        CompressDataSet = OutPutS.ToArray()

        ZipS = Nothing
        InputS.Close()
        OutPutS.Close()
        InputS = Nothing
        OutPutS = Nothing

    End Function

    ''' <summary>
    ''' Reverses CompressDataSet. It then sends the XML text through GestionDataSet, which rewrites
    ''' the lines in blocks, and builds the returned DataSet from that text with Transforma_DataSet.
    ''' </summary>
    Public Function DecompressDataSet(ByVal ArrInput() As Byte) As DataSet

        Dim ArrOutput() As Byte
        Dim MSInputZip = New MemoryStream
        Dim MSOutputDatos = New MemoryStream
        Dim ZipS As ZipInputStream
        Dim ZipE As ZipEntry
        Dim Datos As DataSet
        Dim Reader As StreamReader
        Dim TextoXML As String
        Dim CantByte As Long = 0
        Dim DatosOriginales As String = ""

        ' The input is copied into a stream and rewound to position 0. Without the rewind the ZIP
        ' reader would start at the end and find no entry.
        MSInputZip.Write(ArrInput, 0, ArrInput.Length)
        MSInputZip.Position = 0
        ZipS = New ZipInputStream(MSInputZip)
        ' GetNextEntry positions the reader on the first entry; any later entries are ignored.
        ZipE = ZipS.GetNextEntry()   '.zip y le pasamos el archivo
        ZipS.Password = "<ZIP_PASSWORD>"
        ReDim ArrOutput(2047)
        'Escribimos desde la memoria de ZipS y la almacenamos en MSOutputDatos

        Do

            ' Reads in 2048-byte chunks until Read returns 0 at the end of the entry. Only
            ' CantByte bytes of each chunk are valid, so the write uses that count rather than the
            ' buffer length.
            CantByte = ZipS.Read(ArrOutput, 0, ArrOutput.Length())
            If CantByte > 0 Then
                MSOutputDatos.Write(ArrOutput, 0, CantByte)
            Else

                Exit Do
            End If
        Loop

        ZipS.Close()

        ' Rewinding lets the StreamReader read the whole decompressed XML from the start.
        MSOutputDatos.Position = 0  'Colocamos el puntero al inicio
        Datos = New DataSet

        'Usamos un Reader para que lea el contenido del MemoryStream

        Reader = New StreamReader(MSOutputDatos)
        TextoXML = Reader.ReadToEnd
        Reader.Close()
        Reader = Nothing
        DatosOriginales = GestionDataSet(TextoXML)

        Datos = Transforma_DataSet(DatosOriginales)

        'libera Recursos
        ZipS = Nothing
        MSInputZip.Close()
        MSOutputDatos.Close()
        MSInputZip = Nothing
        MSOutputDatos = Nothing

        Return Datos

    End Function

    ''' <summary>
    ''' Does the same unpacking as DecompressDataSet, but passes the XML straight to DataSet.ReadXml
    ''' and skips GestionDataSet and Transforma_DataSet. ReadSchema builds tables and column types
    ''' from the inline schema that CompressDataSet wrote.
    ''' </summary>
    Function DecompressDataSetSinFecha(ByVal ArrInput() As Byte) As DataSet

        Dim ArrOutput() As Byte
        Dim MSInputZip = New MemoryStream
        Dim MSOutputDatos = New MemoryStream
        Dim Fs As FileStream
        Dim ZipS As ZipInputStream
        Dim ZipE As ZipEntry
        Dim Datos As DataSet
        Dim Datos2 As DataSet
        Dim TextoXML As String
        Dim CantByte As Long = 0
        Dim DatosOriginales As String = ""

        MSInputZip.Write(ArrInput, 0, ArrInput.Length)
        MSInputZip.Position = 0
        ZipS = New ZipInputStream(MSInputZip)
        ZipE = ZipS.GetNextEntry()   '.zip y le pasamos el archivo
        ZipS.Password = "<ZIP_PASSWORD>"
        ReDim ArrOutput(2047)
        'Escribimos desde la memoria de ZipS y la almacenamos en MSOutputDatos

        Do

            CantByte = ZipS.Read(ArrOutput, 0, ArrOutput.Length())
            If CantByte > 0 Then
                MSOutputDatos.Write(ArrOutput, 0, CantByte)
            Else

                Exit Do
            End If
        Loop

        ZipS.Close() 'Cerramos ZipStream 

        MSOutputDatos.Position = 0  'Colocamos el puntero al inicio
        Datos = New DataSet
        Datos2 = New DataSet
        Datos2.ReadXml(MSOutputDatos, System.Data.XmlReadMode.ReadSchema)

        ZipS = Nothing
        MSInputZip.Close()
        MSOutputDatos.Close()
        MSInputZip = Nothing
        MSOutputDatos = Nothing

        Return (Datos2)


    End Function

    ''' <summary>
    ''' Splits a DataSet's XML text into the root tag, the inline schema and the lines after it. It
    ''' passes those lines through AjustarValoresFechaHora in blocks of Tamano_Bloque lines, then
    ''' reassembles root, schema and adjusted lines. Blank input returns Nothing. Lines must end
    ''' with vbNewLine, since every position search looks for it.
    ''' </summary>
    Function GestionDataSet(ByVal Ds_EsquemaString As String, Optional ByVal Tamano_Bloque As Long = 500) As String

        Dim Esquema As String
        Dim bloque As String
        Dim Retorno As String
        Dim PrimerPos As Integer = 0
        Dim UltimaPos As Integer = 0
        Dim i As Integer = 0
        Dim Contador As Integer

        Dim DsString_Ori As String
        Dim DsString_Mod As String
        Dim Linea_Parte As String

        Dim tabla As String
        Dim TagLectura As String
        Dim Rows As Long = 0

        PrimerPos = 0
        UltimaPos = 0
        Contador = 0
        i = 0

        'descompongo el string para agregarlo luego al final.. antes obtengo el tamano de bloque que el usuario desea emplear en la transmision del archivo
        If Ds_EsquemaString.Trim <> "" Then

            ' Esquema runs from "<xs:schema" up to the line break after "</xs:schema>". It holds
            ' the whole schema block including its closing tag, but not that line break.
            Esquema = Ds_EsquemaString.Substring(Ds_EsquemaString.IndexOf("<xs:schema"), Ds_EsquemaString.IndexOf(vbNewLine, Ds_EsquemaString.IndexOf("</xs:schema>")) - Ds_EsquemaString.IndexOf("<xs:schema"))
            DsString_Mod = Ds_EsquemaString.Replace(Esquema, "")
            PrimerPos = Esquema.IndexOf("<xs:element name=")

            UltimaPos = Esquema.IndexOf("msdata:IsDataSet")
            ' The first xs:element in a WriteXml schema is the DataSet element carrying
            ' msdata:IsDataSet, so the text between them is the root name. For example,
            ' <xs:element name="NewDataSet" msdata:IsDataSet=...> gives tabla NewDataSet. The -1
            ' drops the space before msdata.
            tabla = Replace(Replace(Esquema.Substring(PrimerPos, (UltimaPos - PrimerPos - 1)), "<xs:element name=", ""), Chr(34), "")
            tabla = tabla.Trim
            TagLectura = "<" & tabla & ">"
            'busco la primera posicion del tag
            PrimerPos = DsString_Mod.IndexOf("<", DsString_Mod.IndexOf(TagLectura, 0) + TagLectura.Length)  'posicion final del elemento
            i = IIf(DsString_Mod.IndexOf(vbNewLine, PrimerPos) = -1, DsString_Mod.Length - PrimerPos, DsString_Mod.IndexOf(vbNewLine, PrimerPos) - PrimerPos)
            Linea_Parte = DsString_Mod.Substring(PrimerPos, i)
            ' If the first inner line is already the root's closing tag, there are no rows and
            ' Retorno stays empty.
            If Linea_Parte <> ("</" & tabla & ">") Then
                ' Rows counts lines, not table rows: each pass through the Else branch appends one
                ' line to bloque. With the default 500 and 1200 lines, two blocks of 500 are
                ' flushed inside the loop and the last 200 after it.
                While Linea_Parte <> ("</" & tabla & ">")

                    ' The flush branch consumes no line. It drops the processed prefix of
                    ' DsString_Mod up to UltimaPos, which equals PrimerPos at this point, so
                    ' PrimerPos 0 then points at the current line.
                    If (Rows Mod Tamano_Bloque = 0) And (Rows <> 0) Then

                        'agregar los valores ajustados
                        Retorno = Retorno & AjustarValoresFechaHora(bloque)
                        bloque = ""
                        Rows = 0
                        DsString_Mod = DsString_Mod.Remove(0, UltimaPos)
                        PrimerPos = 0
                    Else
                        Rows = Rows + 1

                        ' UltimaPos is the "<" that starts the next line, so the appended text is
                        ' the current line, its line break and the next line's indentation.
                        ' IndexOf("<", UltimaPos) then returns UltimaPos itself.
                        UltimaPos = DsString_Mod.IndexOf("<", DsString_Mod.IndexOf(vbNewLine, PrimerPos))
                        bloque = bloque & DsString_Mod.Substring(PrimerPos, UltimaPos - PrimerPos)
                        PrimerPos = DsString_Mod.IndexOf("<", UltimaPos)  'posicion final del elemento
                        i = IIf(DsString_Mod.IndexOf(vbNewLine, PrimerPos) = -1, DsString_Mod.Length - PrimerPos, DsString_Mod.IndexOf(vbNewLine, PrimerPos) - PrimerPos)
                        Linea_Parte = DsString_Mod.Substring(PrimerPos, i)
                    End If
                End While
                ' Flushes the final partial block, which the in-loop test leaves behind because it
                ' fires only on multiples of Tamano_Bloque.
                If Rows > 0 Then
                    Retorno = Retorno & AjustarValoresFechaHora(bloque)
                    Rows = 0
                End If
            End If
            ' Rebuilds the text in the order WriteXml produced it: root opening tag, schema,
            ' adjusted lines, root closing tag.
            DsString_Ori = "<" & tabla & ">" & vbNewLine
            DsString_Ori = DsString_Ori & Esquema & vbNewLine
            DsString_Ori = DsString_Ori & Retorno
            DsString_Ori = DsString_Ori & "</" & tabla & ">"
        End If
        Return (DsString_Ori)
    End Function

End Module
