' Lists the file transfer protocols, which System.Text.Json reads and writes as names rather than
' numbers.
Imports System.Text.Json.Serialization

<JsonConverter(GetType(JsonStringEnumConverter))>
Public Enum Protokoll
    SFTP = 0
    FTP = 1
    FTPS_explizit = 2
    FTPS_implizit = 3
End Enum
