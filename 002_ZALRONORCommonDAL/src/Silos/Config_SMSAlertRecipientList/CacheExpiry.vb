' Empty class: this silo defines no related-cache expiry.
Namespace Silos.Config_SMSAlertRecipientList

  Public Class CacheExpiry

  End Class

End Namespace
