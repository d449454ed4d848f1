Option Strict On

Imports MDT.Reflection
Imports Common.Undoing
Imports UG.BC3.DataTypes
Imports Common.EnumExtensions
Imports UG.BC3.Threading
Imports Common.Identified
Imports Common.Databinding
Imports UG.BC3.Containers
Imports Common.Exceptions
Imports Common.Logging
Imports Common.DataManagement
Imports Common.Tuples

Imports Common.Events
Imports Common.Events.UtilFuncs

Imports System.Linq

Partial Public Class ParameterStudyConfig




End Class
