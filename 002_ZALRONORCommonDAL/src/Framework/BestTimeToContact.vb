' Lists contact-time preferences as integer codes, with 999 for Undefined.
Namespace Framework
''BestTimeToContact
Public Enum BestTimeToContact
    Morning = 1
    Midday = 2
    Afternoon = 3
    Evening = 4
    Undefined = 999
End Enum
End Namespace
