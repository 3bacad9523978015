#!/bin/bash
# Stand-in for zip.bat, which TurboBrowser runs hidden as zip.bat "<archive>" after writing the
# files to zip, one full path a line, to zipfiles.lst in the working directory. It adds them to the
# archive (made when missing) with this machine's zip, without their folders.
tr '\\' / < zipfiles.lst | tr -d '\r' | zip -q -j "$1" -@
