' Defines a joint type that carries one faulting value, set up for metric or non-metric units when
' built and then registered in the joint's inherited property collection.
Imports LORDATIX.Properties

Namespace Analyses.AFM
    Public Class AfmJoint
        Inherits LORDATIX.Profiles.Joint

        Private _Faulting As New TGSingle(3, "Faulting")
        Public ReadOnly Property Faulting As TGSingle
            Get
                Return _Faulting
            End Get
        End Property

        Public Sub New(ByVal aIsMetric As Boolean)
            ' Metric joints report faulting in millimetres, others in inches.
            Faulting.InitializeUnits(aIsMetric, LORDATIX.Units.eUnit.Inches, LORDATIX.Units.eUnit.Millimeters)
            ' Units are initialized before the property is added, so it enters the collection
            ' already configured.
            Call Properties.Add(Faulting)
        End Sub
    End Class
End Namespace
