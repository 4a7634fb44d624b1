Imports System.Configuration
Imports System.ServiceModel
Imports System.Threading

''' <summary>
''' Opens the event manager's services, each in the ServiceHost that DerivedFactory creates for it
''' (as IIS did for the .svc files), at [base address]/[service].svc, with the endpoints of
''' App.config. Start: RnD.EventManager.Host.exe [base address]; default: the BaseAddress setting.
''' </summary>
Module Program

    Private ReadOnly sServices As Type() = {GetType(EventManagerService), GetType(AsyncEventManagerService),
                                            GetType(EventManagerWebService), GetType(EventManagerRESTService),
                                            GetType(TimedEventManager)}

    Sub Main(args As String())
        Dim lBase As New Uri(If(args.Length > 0, args(0), ConfigurationManager.AppSettings("BaseAddress")).TrimEnd("/"c) & "/")
        Dim lHosts As New List(Of ServiceHost)
        For Each lService As Type In sServices
            Dim lHost As ServiceHost = HostFactory.Create(lService, New Uri(lBase, lService.Name & ".svc"))
            lHost.Open()
            lHosts.Add(lHost)
            Console.WriteLine("{0} at {1}", lService.Name, lHost.BaseAddresses(0))
        Next
        Console.WriteLine("Event manager started; Ctrl+C stops it.")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' DerivedFactory's host creation, which is Protected (IIS calls it through the factory).
    ''' </summary>
    Private Class HostFactory
        Inherits DerivedFactory

        Public Shared Function Create(aService As Type, aBaseAddress As Uri) As ServiceHost
            Return New HostFactory().CreateServiceHost(aService, {aBaseAddress})
        End Function
    End Class

End Module
