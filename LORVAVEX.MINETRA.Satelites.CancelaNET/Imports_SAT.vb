Imports eFacturasCore
Imports GuardataCore
Imports CFDLib.CFDI
Imports CFDLib.CFD
Imports CFDLib.Validaciones
Imports CertificatesSATCore
Imports SATDownloaderCore
Imports mshtml
