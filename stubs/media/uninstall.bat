#!/bin/sh
# Stand-in for the media's uninstall.bat: notes in media.log that it ran.
echo uninstall.bat >> media.log
