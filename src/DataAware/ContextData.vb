Namespace DataAware

End Namespace
