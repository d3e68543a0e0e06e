' Stand-in for ClickOnce deployment (System.Deployment.Application). Mono ships an empty
' System.Deployment assembly, so EvteNia's checks of ApplicationDeployment.IsNetworkDeployed fail
' to load there. This assembly takes the framework's name and public key (delay-signed, never
' verified by Mono) and is laid into a GAC prefix that MONO_GAC_PREFIX names (stubs/start.sh).
' A program started from a folder is never network-deployed.
Namespace System.Deployment.Application

    Public Class InvalidDeploymentException
        Inherits System.Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public NotInheritable Class ApplicationDeployment

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property IsNetworkDeployed As Boolean
            Get
                Return False
            End Get
        End Property

        Public Shared ReadOnly Property CurrentDeployment As ApplicationDeployment
            Get
                Throw New InvalidDeploymentException("Application is not installed.")
            End Get
        End Property

        Public ReadOnly Property CurrentVersion As System.Version
            Get
                Return Nothing
            End Get
        End Property
    End Class
End Namespace
