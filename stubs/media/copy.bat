#!/bin/sh
# Stand-in for the media's copy.bat: notes in media.log that it ran.
echo copy.bat >> media.log
