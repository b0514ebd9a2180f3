''' <summary>
''' Application exception identified by a resource code with up to five format parameters, all
''' handed unchanged to AppException. Numeric arguments arrive as strings, e.g. category 12
''' becomes "12".
''' </summary>
Public Class KnowException
    Inherits calratorLib.AppException
    ''' <summary>
    ''' creates new app exception
    ''' </summary>
    ''' <param name="_resCode">code of resource entry with message format</param>
    ''' <param name="_par1">parameter for message formatting (only if format of _rescCode requests it) not used, if null</param>
    ''' <param name="_par2">parameter for message formatting (only if format of _rescCode requests it) not used, if null</param>
    ''' <param name="_par3">parameter for message formatting (only if format of _rescCode requests it) not used, if null</param>
    ''' <param name="_par4">parameter for message formatting (only if format of _rescCode requests it) not used, if null</param>
    ''' <param name="_par5">parameter for message formatting (only if format of _rescCode requests it) not used, if null</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal _resCode As String, Optional ByVal _par1 As String = Nothing, Optional ByVal _par2 As String = Nothing, Optional ByVal _par3 As String = Nothing, Optional ByVal _par4 As String = Nothing, Optional ByVal _par5 As String = Nothing)
        MyBase.New(_resCode, _par1, _par2, _par3, _par4, _par5)
    End Sub

    ''' <summary>
    ''' Keeps the causing exception as inner exception along with the resource code and
    ''' parameters.
    ''' </summary>
    Public Sub New(ByVal _innerException As System.Exception, ByVal _resCode As String, Optional ByVal _par1 As String = Nothing, Optional ByVal _par2 As String = Nothing, Optional ByVal _par3 As String = Nothing, Optional ByVal _par4 As String = Nothing, Optional ByVal _par5 As String = Nothing)
        MyBase.New(_innerException, _resCode, _par1, _par2, _par3, _par4, _par5)
    End Sub
End Class

''' <summary>
''' business exception with special resource message: keyword is in use
''' </summary>
''' <remarks>parameters see calratorLib.AppException</remarks>
Public Class KnowExceptionKwInUse
    Inherits KnowException

    ''' <summary>
    ''' Separate type so callers can catch this case on its own; parameters are the same as for
    ''' KnowException.
    ''' </summary>
    Public Sub New(ByVal _resCode As String, Optional ByVal _par1 As String = Nothing, Optional ByVal _par2 As String = Nothing, Optional ByVal _par3 As String = Nothing, Optional ByVal _par4 As String = Nothing, Optional ByVal _par5 As String = Nothing)
        MyBase.New(_resCode, _par1, _par2, _par3, _par4, _par5)
    End Sub

    ''' <summary>
    ''' Same as above, with the causing exception kept as inner exception.
    ''' </summary>
    Public Sub New(ByVal _innerException As System.Exception, ByVal _resCode As String, Optional ByVal _par1 As String = Nothing, Optional ByVal _par2 As String = Nothing, Optional ByVal _par3 As String = Nothing, Optional ByVal _par4 As String = Nothing, Optional ByVal _par5 As String = Nothing)
        MyBase.New(_innerException, _resCode, _par1, _par2, _par3, _par4, _par5)
    End Sub

End Class
