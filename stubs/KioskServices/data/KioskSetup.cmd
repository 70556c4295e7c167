@echo off
rem Stand-in for the kiosk's installer, served by the stand-in server: it installs nothing.
echo Stand-in installer: nothing to install (%*)
