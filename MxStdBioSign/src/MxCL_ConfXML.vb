Imports System.IO
Imports System.Xml
Imports MxStdBioSign.wsMxBiox

''' <summary>
''' Holds settings read from an XML configuration file. It also offers helpers for appending to log
''' files, for reading and writing single values in that file, and for reading the database server's
''' time.
''' </summary>
Public Class MxCL_ConfXML

    ''' <summary>
    ''' The scalar fields below are filled by the constructor or by SQW; with several rows, the last
    ''' row's values win.
    ''' </summary>
    Public IDPunto As Long
    Public Http1 As String
    Public Http2 As String
    Public Http3 As String
    Public Http4 As String
    Public IDCliente As Long
    Public SoloVerifica As Long
    Public VersionUpgrade As String
    Public SHOW As Long

    ''' <summary>
    ''' Receives Http1 to Http4 of each row read, in that order. It is never cleared, so each
    ''' constructor or SQW call adds four entries per row.
    ''' </summary>
    Public HttpColeccion As New Collection

    Public RutaCofnXML As String

    ''' <summary>
    ''' iBitacora is fixed at 1, so the condition always holds and every call writes whatever Nivel
    ''' is. Once Log.txt passes 3042000 bytes it is deleted and restarted with a note saying it was
    ''' rotated. Any exception, including I/O errors, is swallowed, so logging never fails the
    ''' caller.
    ''' </summary>
    Public Sub EscribirLog(ByVal Ruta As String, ByVal Evento As String, Optional ByVal Nivel As Integer = 1)
        Dim fic
        Dim iBitacora As Long = 1
        fic = Ruta & "\Log.txt"

        Try

            If ((iBitacora = 2) And (Nivel = 2)) Or (iBitacora = 1) Then
                Dim ROTADO As Boolean
                ROTADO = False

                If File.Exists(fic) Then
                    If FileLen(fic) > 3042000 Then 'Aproximadamente 3 mb
                        File.Delete(fic)
                        ROTADO = True
                    End If
                End If

                ' The folder is created before AppendText so a missing folder does not make the
                ' write fail. CreateDirectory does nothing if the folder already exists.
                Directory.CreateDirectory(Ruta)
                Dim sw As StreamWriter = File.AppendText(fic)
                If ROTADO = True Then sw.WriteLine(Now.ToString + ": Se ha rotado el Archivo de Log Automaticamente")

                ' An event starting with "-" is written as a separator line instead of its own
                ' text.
                If Not Evento.StartsWith("-") Then
                    sw.WriteLine(Now.ToString + ": " + Evento)
                Else
                    sw.WriteLine(Now.ToString + ": -----------------------------------------------------------------------")
                End If
                sw.Close()
                sw = Nothing
            End If

        Catch

        End Try

    End Sub


    ''' <summary>
    ''' Logs into a Log folder under the process's current directory, which can differ from the
    ''' executable's folder.
    ''' </summary>
    Sub EscribirLogs(ByVal Evento As String, Optional ByVal Nivel As Integer = 1)

        Dim Directorio As String = Nothing

        Directorio = Directory.GetCurrentDirectory & IO.Path.DirectorySeparatorChar & "Log"

        EscribirLog(Directorio, Evento, Nivel)

    End Sub


    ''' <summary>
    ''' Reads the configuration with an inferred schema and takes the first table. A missing file or
    ''' table throws, as does a missing column among Http1 to Http4, SHOWDIALOGSYNC, NEWVERSION or
    ''' SOLOVERIFICA. IDPUNTO and IDCliente are optional and become 0 when the column is absent or
    ''' the value is empty.
    ''' </summary>
    Public Sub New(ByVal RutaArchivoXML As String)

        Dim Datos_DataSet As DataSet
        Dim Datos_tabla As DataTable
        Dim i As Integer

        Datos_DataSet = New DataSet

        Datos_DataSet.ReadXml(RutaArchivoXML, XmlReadMode.InferSchema)
        Datos_tabla = Datos_DataSet.Tables(0)
        RutaCofnXML = RutaArchivoXML

        If Datos_tabla.Rows.Count > 0 Then

            For i = 0 To Datos_tabla.Rows.Count - 1


                If Datos_tabla.Columns.Contains("IDPUNTO") Then
                    ' With an inferred schema every column holds strings, so an empty IDPUNTO
                    ' value compares equal to "" and becomes 0.
                    IDPunto = IIf(Datos_tabla.Rows(i)("IDPUNTO") = "", 0, Datos_tabla.Rows(i)("IDPUNTO"))
                Else
                    IDPunto = 0
                End If
                Http1 = Datos_tabla.Rows(i)("Http1")
                HttpColeccion.Add(Http1)
                Http2 = Datos_tabla.Rows(i)("Http2")
                HttpColeccion.Add(Http2)
                Http3 = Datos_tabla.Rows(i)("Http3")
                HttpColeccion.Add(Http3)
                Http4 = Datos_tabla.Rows(i)("Http4")
                HttpColeccion.Add(Http4)
                If Datos_tabla.Columns.Contains("IDCliente") Then
                    IDCliente = IIf(Datos_tabla.Rows(i)("IDCliente") = "", 0, Datos_tabla.Rows(i)("IDCliente"))
                Else
                    IDCliente = 0
                End If
                SHOW = CLng(Datos_tabla.Rows(i)("SHOWDIALOGSYNC"))
                VersionUpgrade = CStr(Datos_tabla.Rows(i)("NEWVERSION"))
                SoloVerifica = CLng(Datos_tabla.Rows(i)("SOLOVERIFICA"))

            Next

        End If

        ' Clear only empties the loaded rows, after their values have been copied into the fields.
        Datos_DataSet.Clear()
        Datos_tabla.Clear()

    End Sub

    ''' <summary>
    ''' Reloads the same fields from a file without a read mode. Unlike the constructor, it requires
    ''' the IDPUNTO and IDCliente columns. It leaves SHOW and SoloVerifica unchanged and appends to
    ''' HttpColeccion instead of replacing it.
    ''' </summary>
    Public Sub SQW(ByVal RutaArchivoXML As String)


        Dim Datos_DataSet As DataSet
        Dim Datos_tabla As DataTable
        Dim i As Integer
        Datos_DataSet = New DataSet

        Datos_DataSet.ReadXml(RutaArchivoXML)
        Datos_tabla = Datos_DataSet.Tables(0)
        RutaCofnXML = RutaArchivoXML

        If Datos_tabla.Rows.Count > 0 Then

            For i = 0 To Datos_tabla.Rows.Count - 1

                IDPunto = IIf(Datos_tabla.Rows(i)("IDPUNTO") = "", 0, Datos_tabla.Rows(i)("IDPUNTO"))
                Http1 = Datos_tabla.Rows(i)("Http1")
                HttpColeccion.Add(Http1)
                Http2 = Datos_tabla.Rows(i)("Http2")
                HttpColeccion.Add(Http2)
                Http3 = Datos_tabla.Rows(i)("Http3")
                HttpColeccion.Add(Http3)
                Http4 = Datos_tabla.Rows(i)("Http4")
                HttpColeccion.Add(Http4)
                IDCliente = IIf(Datos_tabla.Rows(i)("IDCliente") = "", 0, Datos_tabla.Rows(i)("IDCliente"))
                VersionUpgrade = CStr(Datos_tabla.Rows(i)("NEWVERSION"))

            Next

        End If

        Datos_DataSet.Clear()
        Datos_tabla.Clear()

    End Sub

    ''' <summary>
    ''' Sets the text of every direct child of the root whose name is Key. Nested elements are not
    ''' searched, and a missing key changes nothing. Load errors propagate, while failures during
    ''' saving are swallowed.
    ''' </summary>
    Public Sub GrabaValoresXML(ByVal RutaArchivoXML As String, ByVal Key As String, ByVal Valor As String)
        Dim contador As Integer
        Dim objXMLDoc As New XmlDocument
        contador = 0
        ' With no resolver, external DTDs or entities referenced by the file are not fetched.
        objXMLDoc.XmlResolver = Nothing
        objXMLDoc.Load(RutaArchivoXML)
        For Each objchilditems As XmlNode In objXMLDoc.DocumentElement.ChildNodes
            If objchilditems.Name = Key Then

                objXMLDoc.DocumentElement.ChildNodes(contador).InnerText = Valor
            End If
            contador = contador + 1
        Next
        Try
            ' The file is kept read-only between writes, so the attribute is cleared before saving
            ' and set back afterwards. SetAttributes replaces all attributes, so others such as
            ' Hidden are dropped.
            File.SetAttributes(RutaArchivoXML, System.IO.FileAttributes.Normal)

            objXMLDoc.Save(RutaArchivoXML)
            File.SetAttributes(RutaArchivoXML, System.IO.FileAttributes.ReadOnly)

        Catch
        End Try

        objXMLDoc = Nothing

    End Sub

    ''' <summary>
    ''' Returns the text of the first direct child of the root whose name is Key. If there is none,
    ''' the function ends without Return and yields Nothing.
    ''' </summary>
    Public Function ExtraerValoresXML(ByVal RutaArchivoXML As String, ByVal Key As String) As String
        Dim i As Integer
        Dim objXMLDoc As New XmlDocument
        i = 0
        objXMLDoc.XmlResolver = Nothing
        objXMLDoc.Load(RutaArchivoXML)
        For Each objchilditems As XmlNode In objXMLDoc.DocumentElement.ChildNodes

            If objchilditems.Name = Key Then
                Dim Respuesta As String

                Respuesta = objXMLDoc.DocumentElement.ChildNodes(i).InnerText
                Return Respuesta

            End If
            i = i + 1
        Next

    End Function

    ''' <summary>
    ''' Asks the server for its current time with the SQL Server function getdate(), so the
    ''' database's clock is used rather than this machine's. Fill opens the connection if it is
    ''' closed and restores its state afterwards.
    ''' </summary>
    Public Function Lee_FechaServer(ByRef cnBase As OleDb.OleDbConnection) As DateTime
        Dim Datos As New Data.DataTable
        Dim strSql As String
        Dim datAdapter As System.Data.OleDb.OleDbDataAdapter

        strSql = " select getdate() as fecha "
        datAdapter = New OleDb.OleDbDataAdapter(strSql, cnBase)
        datAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
        datAdapter.Fill(Datos)

        If Datos.Rows.Count > 0 Then
            Return (Datos.Rows(0)("fecha"))
        Else
            Return (CDate(""))
        End If

    End Function

    ''' <summary>
    ''' Uses the same rotation, filtering and error handling as EscribirLog, but writes to
    ''' LogIdentificador.txt.
    ''' </summary>
    Public Sub EscribirLogIdentificacion(ByVal Ruta As String, ByVal Evento As String, Optional ByVal Nivel As Integer = 1)
        Dim fic
        Dim iBitacora As Long = 1
        fic = Ruta & "\LogIdentificador.txt"

        Try

            If ((iBitacora = 2) And (Nivel = 2)) Or (iBitacora = 1) Then
                Dim ROTADO As Boolean
                ROTADO = False

                If File.Exists(fic) Then
                    If FileLen(fic) > 3042000 Then 'Aproximadamente 3 mb
                        File.Delete(fic)
                        ROTADO = True
                    End If
                End If

                Directory.CreateDirectory(Ruta)
                Dim sw As StreamWriter = File.AppendText(fic)
                If ROTADO = True Then sw.WriteLine(Now.ToString + ": Se ha rotado el Archivo de Log Automaticamente")

                If Not Evento.StartsWith("-") Then
                    sw.WriteLine(Now.ToString + ": " + Evento)
                Else
                    sw.WriteLine(Now.ToString + ": -----------------------------------------------------------------------")
                End If
                sw.Close()
                sw = Nothing
            End If

        Catch

        End Try

    End Sub

End Class
