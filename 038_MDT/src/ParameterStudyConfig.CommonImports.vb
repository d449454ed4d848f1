Imports Common
Imports Common.Collections
Imports Common.Identified
Imports Common.Text
Imports Common.Events
Imports Common.Units
Imports Common.Distributions
Imports Common.Serialization
Imports Common.DataBinding
Imports Common.Time
Imports Common.Numeric

Imports Common.Reflection
Imports Common.Undoing
Imports Common.DataManagement

Imports Common.ManagedUnits
Imports Common.Exceptions
Imports System.Drawing.Imaging
Imports Common.Logging
Imports Common.Progress
Imports System.Numerics
Imports DU = Common.Distributions.Univariate
Imports System.Runtime.CompilerServices

Partial Public Class ParameterStudyConfig


End Class
