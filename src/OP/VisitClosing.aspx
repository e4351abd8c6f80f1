This is a marker file. The page is precompiled into bin/App.dll.
