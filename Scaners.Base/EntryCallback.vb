''' <summary>
''' Callback that takes one ActionArgs entry as its only argument.
''' </summary>
Public Delegate Sub EntryCallback(args As ActionArgs)
