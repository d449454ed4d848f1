''' <summary>
''' Calendar constants the MSC input tables are laid out with. Written from its callers (MSCInput).
''' </summary>
Friend NotInheritable Class ConstantsLibrary

  Private Sub New()
  End Sub

  ''' <summary>Hours in a day: the width of one day's block in an hourly table.</summary>
  Public Const NUM_HOURS_PER_DAY As Integer = 24

  ''' <summary>Days in a week.</summary>
  Public Const NUM_DAYS_PER_WEEK As Integer = 7

End Class
