/* Stand-in for the Java runtime's jvm.dll, which InitJava loads from <java home>\bin\server to learn
   that a runtime is there before the bridge (TBKConnect64.dll) is used. Nothing calls into it, so it
   is an empty library; the build puts it at java/bin/server/jvm.dll beside the add-in. */
