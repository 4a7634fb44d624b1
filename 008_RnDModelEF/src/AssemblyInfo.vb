Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

' Allgemeine Informationen über eine Assembly werden über die folgenden
' Attribute gesteuert. Ändern Sie diese Attributwerte, um die Informationen zu ändern,
' die einer Assembly zugeordnet sind.

' Die folgenden GUIDs sind für das TypeLib reserviert, wenn dieses Projekt für COM verfügbar gemacht wird
<Assembly: Guid("f27f05bf-a163-4ce9-8407-62f17faf130a")>
