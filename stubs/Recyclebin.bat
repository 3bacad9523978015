#!/bin/bash
# Stand-in for Recyclebin.bat, the helper TurboBrowser's recycle-bin button starts to show the
# recycle bin. It records that it ran, with the trash folder the recycle bin stands for here
# (~/.local/share/Trash/files), in stand-ins.log in the working directory.
echo "Recyclebin.bat $HOME/.local/share/Trash/files" >> stand-ins.log
