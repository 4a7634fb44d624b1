' Full-form sample type link DTO; it inherits every header property and adds none.
Imports RnD.Common
Imports System.ComponentModel.DataAnnotations

Public Class SampleTypeSampleTypeFullDTO
    Inherits SampleTypeSampleTypeHeaderDTO
End Class
