Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Data

Public Module MxCl_ZonaHoraria
    'Esta funcion corrige los valores fecha-hora de la cadena en formato XML segun la diferencia entre
    'la hora local y la hora UTC(Coordinado Universalmente)
    ' por ultimo el retorno tiene una cadena en formato XML con los datos corregidos
    Public Function AjustarValoresFechaHora(ByVal xmlString As String) As String
        Dim strPattern As String
        Dim strAns As String = ""
        Dim DsLocal As DataSet

        'Esto se hace cuando le pasan la cadena vacia.. entonces no procesa nada y envia al retorno un valor
        ' ""
        If xmlString <> "" Then
            strPattern = ""
            DsLocal = New DataSet
            strPattern = "(?<DATE>\d{4}-\d{2}-\d{2})(?<TIME>T\d{2}:\d{2}:\d{2}.\d{7})(?<HOUR>[-|\+]\d{2})(?<LAST>:\d{2})"
            strAns = Regex.Replace(xmlString, strPattern, AddressOf DameCompensacionHora)
        End If
        Return (strAns)
    End Function

    'Esta es la funcion que ejecuta la rutina de modificacion de la expresion regular.. las
    ' variables convoluciona.. fecha.. hora minutos y segundos.. calcula la diferencia entre la hora local y la
    ' hora UTC para luego modificar el dato desfazando la diferencia en la hora para corregir
    Private Function DameCompensacionHora(ByVal m As Match) As String
        Dim strResultado As String
        Dim strHora As Object
        Dim strHoraLast As Object
        Dim strFecha As Object
        Dim dtFechaLocal As DateTime
        Dim dtFechaUTC As DateTime
        Dim lngMinutosAbsolutos As Integer
        Dim lngHoraVieja As Integer
        Dim sngCompensacion As Integer
        Dim sngTotalMinutos As Integer
        Dim strSigno As String
        Dim strDesfase As String
        Dim strHoraOriginal As Object


        strFecha = ""
        strHora = ""
        strHoraOriginal = ""
        strHoraLast = ""

        strFecha = m.Result("${DATE}")
        strHora = m.Result("${HOUR}")
        strHoraOriginal = m.Result("${TIME}")
        strHoraLast = m.Result("${LAST}")
        'convoluciones: Armo las dos fechas
        dtFechaLocal = DateTime.Parse(strFecha).AddHours(12)
        dtFechaUTC = dtFechaLocal.ToUniversalTime

        'Ahora tengo que sacar la diferencia.. esto lo paso a minutos y lo ajusto en la expresion regular.. primero la hora y luego los minutos
        sngTotalMinutos = dtFechaLocal.Subtract(dtFechaUTC).TotalMinutes

        lngMinutosAbsolutos = sngTotalMinutos Mod &H3C

        sngCompensacion = ((sngTotalMinutos - lngMinutosAbsolutos) / &H3C)

        If Math.Abs(lngMinutosAbsolutos) > 0 Then
            strHoraLast = (":" & Math.Abs(lngMinutosAbsolutos).ToString)
        End If
        lngHoraVieja = Integer.Parse(strHora)
        strSigno = sngCompensacion.ToString("+0#;-0#;-0#")
        strDesfase = strFecha & strHoraOriginal & strSigno & strHoraLast
        'fin de rutina: retornos
        strResultado = m.Result(strDesfase)
        m = Nothing
        Return (strResultado)

    End Function

    'esta funcion recupera los valores fecha hora del dataset que envia cada item (opcional)
    Public Function DataSet_FechaHora(ByVal XMLStringData As String) As DateTime
        'Esta funcion trae los valores en formato XML y lo trasforma en DataSet
        'una vez que recuperó esto.. establece los valores presentes
        Dim DatosStream As StringReader
        Dim Datos_DataSet As DataSet

        DatosStream = New StringReader(XMLStringData)
        Datos_DataSet = New DataSet
        'copio los valores hacia el DataSet
        Datos_DataSet.ReadXml(DatosStream, XmlReadMode.ReadSchema)

        Return (CDate(Datos_DataSet.Tables("Date").Rows(0).Item(0)))

    End Function
    'Esta funcion trae los datos en una cadena en formato XML y los transforma a un DataSet
    'el retorno es un DataSet
    Public Function Transforma_DataSet(ByVal XMLStringData As String) As DataSet
        'Esta funcion trae los valores en formato XML y lo trasforma en DataSet
        'una vez que recuperó esto.. establece los valores presentes
        Dim DatosStream As StringReader
        Dim Datos_DataSet As DataSet

        DatosStream = New StringReader(XMLStringData)
        Datos_DataSet = New DataSet
        'copio los valores hacia el DataSet
        Datos_DataSet.ReadXml(DatosStream, XmlReadMode.ReadSchema)

        Return (Datos_DataSet)

    End Function

    'Exporta un dataset al formato XML para envio.. y lo asigna a una variable.. como una cadena
    Public Function DataSet_XMLStringData(ByVal Datos_DataSet As DataSet) As String
        Dim Datos_String As New StringWriter

        Datos_DataSet.WriteXml(Datos_String, XmlWriteMode.WriteSchema)

        Return (Datos_String.ToString)

    End Function
End Module
