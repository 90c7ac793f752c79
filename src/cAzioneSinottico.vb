''' <summary>
''' Pairs one SIN_AZIONE action kind with the cControlProp object it applies to.
''' </summary>
Public Class cAzioneSinottico
  Enum SIN_AZIONE
    SA_NUOVO
    SA_INCOLLA
    SA_ELIMINA
    SA_CAMBIA_PROPRIETA
    SA_SPOSTA
  End Enum
  Public Azione As SIN_AZIONE
  Public Oggetto As cControlProp
End Class
