Imports AutoMapper

Namespace Mapping
    ''' <summary>
    ''' Maps the shared models to the rows of the service and back (same names, see Service/Entities.vb).
    ''' </summary>
    Public Class Mapper
        Private Shared ReadOnly _Instance As New Lazy(Of IMapper)(
            Function() New MapperConfiguration(
                Sub(cfg)
                    For Each t In GetType(EvdaVel.Service.Data.Entities.WebProjekt).Assembly.GetTypes().Where(Function(x) x.Namespace = "EvdaVel.Service.Data.Entities")
                        cfg.CreateMap(t, t.BaseType)
                        cfg.CreateMap(t.BaseType, t)
                    Next
                End Sub).CreateMapper())

        Public Shared ReadOnly Property Instance As IMapper
            Get
                Return _Instance.Value
            End Get
        End Property
    End Class
End Namespace
