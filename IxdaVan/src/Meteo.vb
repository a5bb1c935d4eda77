Imports System.IO
Imports System.Data.SqlClient
Imports System.Xml

''' <summary>
''' Holds the latest weather readings in module-level fields and fills them from an XML forecast
''' streamed with an XmlReader from the address in FileMeteo. GetMeteo picks one of two parsers by a
''' substring of that address. Each parser finds today's day element, takes sunrise and sunset,
''' copies the values for the current clock hour into the shared fields, and sums the day's rain
''' into PrecipitacionTotal. Most fields are overwritten only when a non-empty value is found, so
''' they keep earlier text or the "0" defaults. Any exception is caught and discarded, which ends
''' that read silently.
''' </summary>
Module Meteo
    ''' <summary>
    ''' The text of this address decides the parser. Containing "aemet" selects GetAEMET, containing
    ''' "meteored" selects GetMeteored, and anything else leaves every field untouched.
    ''' </summary>
    Public FileMeteo As String = "http://www.aemet.es/xml/municipios_h/localidad_h_28079.xml"
    ''' <summary>
    ''' Current-hour readings are stored as the raw text found in the XML, not as numbers, and hold
    ''' "0" until a read replaces them.
    ''' </summary>
    Public precipitacion As String = "0"
    Public nieve As String = "0"
    Public temperatura As String = "0"
    Public humedad_relativa As String = "0"
    Public VientoDir As String = "0"
    Public WindSpeed As String = "0"
    ''' <summary>
    ''' Sunrise and sunset text from today's element; Nothing until a read sets them.
    ''' </summary>
    Public orto As String
    Public ocaso As String
    ''' <summary>
    ''' Sum of the day's numeric rain values; each parser resets it to 0 once it has today's date
    ''' and before summing.
    ''' </summary>
    Public PrecipitacionTotal As Double
    ''' <summary>
    ''' "aemet" is tested first, so an address containing both substrings goes to GetAEMET.
    ''' </summary>
    Public Sub GetMeteo()
        If FileMeteo.Contains("aemet") Then
            GetAEMET()
        ElseIf FileMeteo.Contains("meteored") Then
            GetMeteored()
        End If
    End Sub
    Private Sub GetMeteored()
        Try
            Dim iHour As Integer = Date.Now.Hour
            'intentamos coger las previsiones de hoy

            Using reader As XmlReader = XmlReader.Create(FileMeteo)

                ' Only the first day element is examined; if its date is not today, nothing is
                ' read.
                reader.ReadToFollowing("day")
                Dim sFecha As String = reader.GetAttribute("value")
                PrecipitacionTotal = 0
                If Not IsNothing(sFecha) Then

                        ' Rebuilds the day value from its first four, middle two and last two
                        ' characters, joined with dashes, so CDate can parse it. A value in any
                        ' other shape throws and ends the read in the Catch.
                        Dim fechaxml As Date = CDate(Left(sFecha, 4) & "-" & Mid(sFecha, 5, 2) & "-" & Right(sFecha, 2))

                        If fechaxml = Date.Today Then
                            'cogemos amanecer y anochecer
                            reader.ReadToFollowing("sun")
                            Dim sOrto As String = reader.GetAttribute("in")
                            If Not IsNothing(sOrto) Then orto = sOrto
                            Dim socaso As String = reader.GetAttribute("out")
                            If Not IsNothing(socaso) Then ocaso = socaso

                            'cogemos las previsiones
                            Dim i As Byte = 0
                            ' i counts hour blocks whose computed hour is 0. The loop stops at the
                            ' second one, so the scan runs through the day and ends where the
                            ' following day's first hour begins.
                            While i < 2

                                reader.ReadToFollowing("hour")
                                Dim shora As String = Left(reader.GetAttribute("value"), 2)

                                If Not IsNothing(shora) Then
                                    ' Takes the first two characters of the hour value and
                                    ' subtracts one: "15:00" gives 14, so that block matches when
                                    ' the clock hour is 14.
                                    Dim ihora As Integer = CInt(shora) - 1
                                    If ihora = 0 Then
                                        i += 1
                                        If i > 1 Then Exit While
                                    End If
                                    ' For every other hour, only the next rain element is read and
                                    ' added to the total. Replace turns a decimal comma into a
                                    ' point because Val stops at a comma: "0,4" adds 0.4 instead
                                    ' of 0.
                                    If ihora <> iHour Then
                                        reader.ReadToFollowing("rain")
                                        Dim Lluvia As String = reader.GetAttribute("value")
                                        If Not IsNothing(Lluvia) Then
                                            If IsNumeric(Lluvia) Then
                                                PrecipitacionTotal += Val(Replace(Lluvia, ",", "."))
                                            End If
                                        End If
                                    End If
                                    If ihora = iHour Then


                                        ' For the matching hour, the loop below scans the
                                        ' following nodes by name. The rain found here is also
                                        ' added to the total, since the branch above skipped this
                                        ' hour.
                                        reader.MoveToFirstAttribute()

                                        While reader.Read() = True
                                            Select Case reader.Name
                                                Case "temp"
                                                    Dim temp As String = reader.GetAttribute("value")
                                                    If Not IsNothing(temp) Then
                                                        temperatura = temp

                                                    End If
                                                Case "wind"
                                                    Dim viento As String = reader.GetAttribute("value")
                                                    If Not IsNothing(viento) Then WindSpeed = viento
                                                    Dim vientoDirec As String = reader.GetAttribute("dir")
                                                    If Not IsNothing(vientoDirec) Then VientoDir = vientoDirec
                                                Case "rain"
                                                    Dim Lluvia As String = reader.GetAttribute("value")
                                                    If Not IsNothing(Lluvia) Then
                                                        If IsNumeric(Lluvia) Then
                                                            precipitacion = Lluvia
                                                            PrecipitacionTotal += Val(Replace(Lluvia, ",", "."))
                                                        End If
                                                    End If
                                                Case "humidity"
                                                    Dim humedad As String = reader.GetAttribute("value")
                                                    If Not IsNothing(humedad) Then humedad_relativa = humedad

                                                Case "snowline"
                                                    Dim nivelnieve As String = reader.GetAttribute("value")
                                                    If Not IsNothing(nivelnieve) Then nieve = nivelnieve
                                                    ' snowline is taken as the last reading of the hour
                                                    ' block, so reaching it ends the inner scan.
                                                    Exit While
                                            End Select
                                        End While
                                    End If
                                End If


                            End While

                        End If
                    End If


                End Using

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Reads a feed of dia elements carrying a fecha attribute. For today's element it takes orto
    ''' and ocaso, then walks the child elements, comparing each periodo attribute with the current
    ''' hour.
    ''' </summary>
    Private Sub GetAEMET()
        Try
            ' Pads the clock hour to two digits so it can be compared with periodo as text, e.g. 9
            ' becomes "09".
            Dim thora As String = Date.Now.Hour.ToString.PadLeft(2, "0"c)
            Using reader As XmlReader = XmlReader.Create(FileMeteo)
                While reader.Read()
                    'empieza en hoy 
                    reader.ReadToFollowing("dia")
                    Dim sFecha As String = reader.GetAttribute("fecha")
                    If Not IsNothing(sFecha) Then

                        ' CDate parses fecha under the current culture; text it cannot parse
                        ' throws and ends the whole read.
                        Dim fechaxml As Date = CDate(sFecha)
                        If fechaxml = Date.Today Then
                            ' Assigned directly, so a missing attribute sets these to Nothing.
                            orto = reader.GetAttribute("orto")
                            ocaso = reader.GetAttribute("ocaso")

                            ' Moves onto the attributes of dia so the next Read continues into its
                            ' child nodes.
                            reader.MoveToFirstAttribute()
                            PrecipitacionTotal = 0
                            While reader.Read()

                                Select Case reader.Name
                                    Case "precipitacion"
                                        Dim Per As String = reader.GetAttribute("periodo")
                                        If Not IsNothing(Per) Then
                                            ' Reading the content also moves the reader past the
                                            ' element.
                                            Dim Lluvia As String = reader.ReadElementContentAsString
                                            If IsNumeric(Lluvia) Then
                                                If Per = thora Then
                                                    precipitacion = Lluvia
                                                End If
                                                ' Every numeric period is added to the total, but
                                                ' only the one whose periodo equals the hour becomes
                                                ' precipitacion.
                                                PrecipitacionTotal += Val(Replace(Lluvia, ",", "."))
                                            End If

                                        End If
                                        Continue While
                                    Case "nieve"
                                        GetValue(reader, thora, nieve)
                                        Continue While
                                    Case "temperatura"
                                        GetValue(reader, thora, temperatura)

                                        Continue While
                                    Case "humedad_relativa"

                                        GetValue(reader, thora, humedad_relativa)

                                        Continue While
                                    Case "viento"

                                        Dim Per As String = reader.GetAttribute("periodo")
                                        If Not IsNothing(Per) Then
                                            If Per = thora Then
                                                ' Looks for the next direccion and velocidad
                                                ' elements after this viento element; empty text
                                                ' keeps the previous value.
                                                reader.ReadToFollowing("direccion")
                                                Dim Element As String = reader.ReadElementContentAsString()
                                                If Element.Length > 0 Then VientoDir = Element

                                                reader.ReadToFollowing("velocidad")
                                                Element = reader.ReadElementContentAsString()
                                                If Element.Length > 0 Then WindSpeed = Element
                                            End If
                                        End If

                                        Continue While
                                    Case "dia"
                                        ' The next dia element marks the end of today's data and
                                        ' ends the scan.
                                        Exit While
                                End Select
                            End While
                        End If


                    End If

                End While

            End Using

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Used for nieve, temperatura and humedad_relativa. If the current element's periodo equals
    ''' Per, its text is written through the ByRef Value. Another period, a missing periodo or empty
    ''' text leaves Value unchanged, and in those cases the reader is not advanced.
    ''' </summary>
    Private Sub GetValue(ByVal reader As XmlReader, ByVal Per As String, ByRef Value As String)
        Dim period As String = reader.GetAttribute("periodo")
        If Not IsNothing(period) Then
            If period = Per Then
                Dim Element As String = reader.ReadElementContentAsString()
                If Element.Length > 0 Then Value = Element
            End If
        End If
    End Sub


End Module
