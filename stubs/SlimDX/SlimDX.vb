' Stand-in for SlimDX, the DirectX wrapper the graphics engine is built on. The program only loads
' this assembly at its start and hands it to requests for SlimDX; nothing calls into it, so it
' holds no members.
