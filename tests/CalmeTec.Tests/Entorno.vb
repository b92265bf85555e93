Imports System.Collections.Concurrent
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The service's folders under the working folder, and a Service1 as OnStart leaves it past the licence check.
''' </summary>
Module Entorno
    Public Const Log As String = "C:\Users\Public\Documents\log\"
    Public Const AppData As String = "C:\inetpub\wwwroot\App_Data\"
    Public Const Historicos As String = "C:\inetpub\wwwroot\historicos\"
    Public Const Inst As String = "<Instalacion>
  <Central Nombre=""Salon"" IP=""127.0.0.2"" Puerto=""20000"" Key=""abc"" Seguridad=""True"">
    <Circuito Nombre=""Luz"" topic=""casa/luz"" />
    <Consigna Nombre=""Temperatura"" topic=""casa/temperatura"" />
    <Alarma Nombre=""Humo"" />
    <Alarma Nombre=""Agua"" Sound=""1"" />
    <Escenas Nombre=""Noche"" topic=""casa/noche"" />
    <UserFuncions Nombre=""Riego"" topic=""casa/riego"" />
    <Comandos Nombre=""Persianas"" topic=""casa/persianas"" />
  </Central>
  <Central Nombre=""Garaje"" IP=""127.0.0.3"" Puerto=""20000"" Key=""xyz"" Seguridad=""False"" grupo=""2"">
    <Alarma Nombre=""Intrusion"" />
  </Central>
</Instalacion>"

    Public Function NuevoServicio(Optional Instalacion As String = Inst) As Service1
        File.WriteAllText(AppData & "Inst.xml", Instalacion)
        File.WriteAllText(AppData & "MQTT.xml", "<MQTT><Config Port=""18830"" User=""casa"" Password=""clave"" />" &
            "<voice_command Topic=""voz/garaje"" Central=""1"" Index=""4"" />" &
            "<Sensores Nombre=""Exterior"" Tipo=""1"" Topic=""sensor/exterior"" /></MQTT>")
        MQTT.PasarelaMqtt.Clear()
        MQTT.SensorValue.Clear()
        MQTT.VComando.Clear()
        Dim Servicio As New Service1
        Servicio.cargarXml()
        Return Servicio
    End Function

    ''' <summary>
    ''' Calls a member of an object, or of a module when Obj is its name, public or not.
    ''' </summary>
    Public Function Llamar(Obj As Object, Nombre As String, ParamArray Args As Object()) As Object
        Dim Tipo As Type = If(TypeOf Obj Is String, GetType(Service1).Assembly.GetType("CalmeTec." & Obj), Obj.GetType())
        Dim Metodo As MethodInfo = Tipo.GetMethod(Nombre, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static,
                                                  Nothing, Args.Select(Function(a) If(a Is Nothing, GetType(Object), a.GetType())).ToArray(), Nothing)
        Return Metodo.Invoke(If(TypeOf Obj Is String, Nothing, Obj), Args)
    End Function

    Public Sub Poner(Obj As Object, Campo As String, Valor As Object)
        Obj.GetType().GetField(Campo, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Obj, Valor)
    End Sub

    Public Function Fecha() As String
        Return Replace(Date.Today.ToShortDateString, "/", "-")
    End Function

    ''' <summary>
    ''' Waits until the day's log file holds the text.
    ''' </summary>
    Public Sub EsperaLog(Texto As String)
        Dim Archivo As String = Log & "log " & Fecha() & ".txt"
        For I As Integer = 1 To 50
            If File.Exists(Archivo) AndAlso New StreamReader(New FileStream(Archivo, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)).ReadToEnd().Contains(Texto) Then Return
            Thread.Sleep(100)
        Next
        Assert.Fail("Not in the day's log: " & Texto)
    End Sub

    ''' <summary>
    ''' The last Historico element of a historic file.
    ''' </summary>
    Public Function UltimoHistorico(Archivo As String) As XElement
        Return XDocument.Load(Historicos & Archivo & ".xml").Root.Elements("Historico").Last()
    End Function
End Module

''' <summary>
''' A stand-in central whose frames the test reads in the order they came.
''' </summary>
Public Class CentralPrueba
    Implements IDisposable
    Public ReadOnly Central As CentralStandIn
    Private ReadOnly Tramas As New BlockingCollection(Of String)

    Public Sub New(Ip As String, Key As String, ParamArray Sensores As Short())
        Central = New CentralStandIn(Ip, 20000, Key, Sensores)
        AddHandler Central.Recibida, Sub(Trama) Tramas.Add(Trama)
    End Sub

    Public Function Espera() As String
        Dim Trama As String = Nothing
        Assert.True(Tramas.TryTake(Trama, 10000), "No frame reached the central")
        Return Trama
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Central.Cerrar()
    End Sub
End Class
