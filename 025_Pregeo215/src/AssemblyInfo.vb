Imports System.Reflection
Imports System.Runtime.InteropServices

' Le informazioni generali relative a un assembly sono controllate dal seguente 
' set di attributi. Per modificare le informazioni associate a un assembly occorre
' modificare i valori di questi attributi.
<Assembly: AssemblyTitle("")>
<Assembly: AssemblyDescription("")>
<Assembly: AssemblyCompany("")>
<Assembly: AssemblyProduct("")>
<Assembly: AssemblyCopyright("Copyright ©  2015")>
<Assembly: AssemblyTrademark("")>

<Assembly: ComVisible(False)>

'Se questo progetto viene esposto a COM, il GUID che segue verrà utilizzato come ID della libreria dei tipi
<Assembly: Guid("8DC77ED9-31AB-45F0-9A98-630E75BCD6DB")>

' Le informazioni sulla versione di un assembly sono costituite dai seguenti quattro valori:
'
'      Versione principale
'      Versione secondaria 
'      Numero build
'      Revisione
'
' È possibile specificare tutti i valori oppure impostare valori predefiniti per i numeri relativi alla revisione e alla build,
' utilizzando il carattere "*" come mostrato di seguito:
' <Assembly: AssemblyVersion("1.0.*")>
<Assembly: AssemblyFileVersion("1.1.0.*")>
<Assembly: AssemblyVersion("1.2.0.0")>
