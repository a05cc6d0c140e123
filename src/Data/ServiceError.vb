Namespace Data

    ''' <summary>
    ''' Galderel.Services.Weather.Data.ServiceError class represents service error
    ''' </summary>
    ''' <remarks>If weather.com service is being accepssed unsuccessfuly
    ''' sucha as bad location code, server error,  Galderel.Services.Weather.Data.Provider only retun 
    ''' this Galderel.Services.Weather.Data.ServiceError error object 
    ''' </remarks>
    Public Class ServiceError
        ''' <summary>
        ''' Holds either the service's err "type" attribute or 0 when the provider caught an
        ''' exception. Description then holds the service's text or the formatted UnexpectedError
        ''' message.
        ''' </summary>
        Private _code As Integer
        Private _description As String

        ''' <summary>
        ''' Code property maps to service error codes
        ''' </summary>
        ''' <value>Integer</value>
        Property Code() As Integer
            Get
                Return _code
            End Get
            Set(ByVal value As Integer)
                _code = value
            End Set
        End Property

        ''' <summary>
        ''' Error description
        ''' </summary>
        ''' <value>String</value>
        Property Description() As String
            Get
                Return _description
            End Get

            Set(ByVal value As String)
                _description = value
            End Set
        End Property
    End Class

End Namespace
