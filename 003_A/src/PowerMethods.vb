' Wraps PowrProf.dll calls that check whether sleep or hibernation is allowed and then enter
' either state.
Imports System.Runtime.InteropServices
Public NotInheritable Class PowerMethods
    Public Declare Function IsPwrSuspendAllowed Lib "PowrProf.dll" () As Boolean
    Public Declare Function IsPwrHibernateAllowed Lib "PowrProf.dll" () As Boolean

    ''' <summary>
    ''' Passing Hibernate True hibernates and False sleeps; a nonzero return means success.
    ''' </summary>
    Public Declare Function SetSuspendState Lib "PowrProf.dll" _
       (Hibernate As Boolean, ForceCritical As Boolean, DisableWakeEvent As Boolean) As Integer
End Class
