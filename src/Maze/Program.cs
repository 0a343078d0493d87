/*
 * Runs a console maze explorer. A Maze turns each integer room number into a seeded grid of
 * directions. Program turns that grid into a character map of posts, each with one wall segment,
 * inside a border that has an opening in the middle of every side. Main loops: it redraws the map
 * when flagged, reads a key, moves the @ marker unless the target cell holds any character, and
 * handles special keys. Leaving through a border opening changes the room number by 1 east/west or
 * 10000 north/south and places the player on the opposite side. Layout sizes are static fields, so
 * initialize must run again after any size change.
 */
using System;
using System.Collections.Generic;

namespace Maze
{
    public class Maze
    {
        // fields
        private int roomNumber;
        /// <summary>
        /// Grids already built, keyed only by room number, so revisiting a room returns the same
        /// array instead of rebuilding it.
        /// </summary>
        private Dictionary<int, Direction[,]> roomCache;
        
        // properties
        public int Seed { get; private set; }
        /// <summary>
        /// Setting the room number builds (or fetches) that room's grid at once, so the cache is
        /// filled before drawMap asks for it.
        /// </summary>
        public int RoomNumber
        {
            get
            {
                return roomNumber;
            }
            set
            {
                roomNumber = value;
                GenerateRoom();
            }
        }
        public int Height { get; private set; }
        public int Width { get; private set; }

        // constructor
        public Maze(int width, int height) : this(width, height, Environment.TickCount) { }
        public Maze(int width, int height, int seed)
        {
            roomCache = new Dictionary<int, Direction[,]>();
            
            Height = height;
            Width = width;
            Seed = seed;

            // The first room number equals the seed, so different seeds start in different rooms
            // of the same endless grid.
            RoomNumber = seed;
        }

        // methods
        /// <summary>
        /// Generates a 2D array of directions using the current room number
        /// </summary>
        public Direction[,] GenerateRoom(int? roomNumber = null)
        {
            // check caches
            if (roomCache.ContainsKey(RoomNumber))
            {
                // A cache hit skips the random generation entirely, which is why later calls for
                // the drawn room cost nothing.
                return roomCache[RoomNumber];
            }

            // build room
            Direction[,] room = new Direction[Height, Width];
            Array directions = Enum.GetValues(typeof(Direction));
            // Seeding Random with the room number makes a room come out the same each time it is
            // built in one run, even after it leaves the cache.
            Random rand = new Random(RoomNumber);
            for (int i = 0; i < Height; i++)
            {
                for (int j = 0; j < Width; j++)
                {
                    // Each cell gets one of the four directions, picked by index into the enum
                    // values in value order.
                    room[i,j] = (Direction)directions.GetValue(rand.Next(directions.Length));
                }
            }

            // cache room
            roomCache[RoomNumber] = room;

            return room;
        }
    }
    public enum Direction { North, South, East, West }
    internal class Program
    {
        // cell size
        static int wallWidth = 3;
        static int wallHeight = 2;
        static int roomWidth = 4;
        static int roomHeight = 2;

        // map size
        static int mapWidth;
        static int mapHeight;

        // room corners/walls
        static char[,] baseMap;

        static void initialize()
        {
            // Posts sit every wallWidth+1 columns with room for one more span plus the closing
            // border; with defaults (4+1)*(3+1)+1 = 21 columns and (2+1)*(2+1)+1 = 10 rows.
            mapWidth = (roomWidth+1) * (wallWidth + 1) + 1;
            mapHeight = (roomHeight+1) * (wallHeight + 1) + 1;

            // build empty map with border
            baseMap = new char[mapHeight, mapWidth];

            // The border gap sits after the post at the rounded-up middle index; with defaults
            // rows 4–5 on the left and right and columns 9–11 on the top and bottom stay open.
            int borderHeightCenter = (int)Math.Ceiling((double)roomHeight / 2);
            int borderWidthCenter = (int)Math.Ceiling((double)roomWidth / 2);

            for (int i = 0; i < mapHeight; i++)
            {
                // Rows strictly between two post rows are skipped, so the opening spans exactly
                // the wallHeight cells of one gap.
                if (i > borderHeightCenter * (wallHeight + 1) && i < (borderHeightCenter + 1) * (wallHeight + 1))
                {
                    continue;
                }
                baseMap[i, 0] = 'X';
                baseMap[i, mapWidth - 1] = 'X';
            }
            for (int i = 0; i < mapWidth; i++)
            {
                if (i > borderWidthCenter * (wallWidth + 1) && i < (borderWidthCenter + 1) * (wallWidth + 1))
                {
                    continue;
                }
                baseMap[0, i] = 'X';
                baseMap[mapHeight - 1, i] = 'X';
            }

            // add room corners
            for (int i = 0; i < roomHeight; i++)
            {
                for (int j = 0; j < roomWidth; j++)
                {
                    // Posts start one span in from the border, so with defaults they land at rows
                    // 3 and 6 and columns 4, 8, 12 and 16.
                    int postI = (i + 1) * (wallHeight + 1);
                    int postJ = (j + 1) * (wallWidth + 1);

                    baseMap[postI, postJ] = 'O';
                }
            }
        }
        static void Main(string[] args)
        {
            initialize();   // sets up wall thickness

            // game variables
            bool playing = true;

            // maze variables
            Maze maze = null;
            bool newMap = true;
            char[,] drawnMap = null;

            // player vars
            int playerI = 1, playerJ = 1;

            // Builds the first Maze before the loop so drawMap has a room to render on the first
            // pass.
            createMap(ref maze, ref newMap, ref playerI, ref playerJ);

            // console
            Console.CursorVisible = false;
            while (playing)
            {
                // make map
                if (newMap)
                {
                    drawnMap = drawMap(maze);
                    newMap = false;
                }
                // The marker is drawn, then erased right after the key is read, so each frame only
                // rewrites one cell instead of clearing the screen.
                drawPlayer(playerI, playerJ);

                // input
                ConsoleKeyInfo key = Console.ReadKey(true);
                drawPlayer(playerI, playerJ, true);

                // handle input
                movePlayer(drawnMap, ref playerI, ref playerJ, key);    // allow player to move smoothly

                // move room
                newMap = moveMap(maze, ref playerI, ref playerJ);

                // Runs after moveMap and can set newMap true again, for example after a prompt has
                // written text below the map.
                handleSpecialKeys(ref maze, ref newMap, ref playerI, ref playerJ, ref key, ref drawnMap, ref playing);
            }
        }
        /// <summary>
        /// Moves the maze much like moving around in an open world game
        /// </summary>
        public static void move(Maze maze, Direction direction)
        {
            int roomNumber = maze.RoomNumber;
            switch (direction)
            {
                // North and south step by 10000 and east/west by 1, so a room number encodes a
                // grid position; from room 5, one step north gives 10005.
                case Direction.North: roomNumber += 10000; break;
                case Direction.South: roomNumber -= 10000; break;
                case Direction.East: roomNumber += 1; break;
                case Direction.West: roomNumber -= 1; break;
            }
            maze.RoomNumber = roomNumber;
        }

        // methods
        static void handleSpecialKeys(ref Maze maze, ref bool newMap, ref int playerI, ref int playerJ, ref ConsoleKeyInfo key, ref char[,] map, ref bool playing)
        {
            if (key.Key == ConsoleKey.R)    // restart
            {
                createMap(ref maze, ref newMap, ref playerI, ref playerJ);
            }
            else if (key.Key == ConsoleKey.S)    // set room number
            {
                int roomNumber;

                // Set before prompting so the prompt text is cleared by a redraw even when the
                // input is rejected and the method returns early.
                newMap = true;
                Console.SetCursorPosition(0, mapHeight + 2);
                if (input("Jump to which room? ", out roomNumber) == false)
                {
                    return;
                }

                maze.RoomNumber = roomNumber;
                playerI = 1;
                playerJ = 1;
            }
            else if (key.Key == ConsoleKey.D)   // set number of rooms
            {
                int width, height;

                newMap = true;
                Console.SetCursorPosition(0, mapHeight + 2);
                if (input($"Room width ({roomWidth}): ", out width) == false)
                {
                    return;
                }
                if (input($"Room height ({roomHeight}): ", out height) == false)
                {
                    return;
                }

                // Grids are sized Height×Width when built, so a new Maze is created after the
                // change rather than reusing cached grids of the old size.
                roomWidth = width;
                roomHeight = height;
                // Recomputes map size, border and posts for the new counts before createMap flags
                // a redraw.
                initialize();
                createMap(ref maze, ref newMap, ref playerI, ref playerJ);
            }
            else if (key.Key == ConsoleKey.H)   // help
            {
                newMap = true;

                Console.Clear();
                Console.ForegroundColor = ConsoleColor.White;
                Console.WriteLine("Arrow keys to move.");
                Console.WriteLine("'Esc' to quit.");
                Console.WriteLine("'h' for this help screen.");
                Console.WriteLine("'r' to re-seed the map.");
                Console.WriteLine("'s' to set the room number.");
                Console.WriteLine("'d' to set room dimensions.");
                Console.WriteLine("'l' to set wall size.");
                Console.WriteLine("<Press any key to continue>");
                Console.ReadKey(true);
            }
            else if (key.Key == ConsoleKey.Escape)  // exit
            {
                playing = false;
            }
            else if (key.Key == ConsoleKey.L)
            {
                int width, height;

                newMap = true;
                Console.SetCursorPosition(0, mapHeight + 2);
                if (input($"Wall width ({wallWidth}): ", out width) == false)
                {
                    return;
                }
                if (input($"Wall height ({wallHeight}): ", out height) == false)
                {
                    return;
                }

                // Only the drawing changes, so the current Maze and its cached grids are kept and
                // just re-rendered with the new spacing.
                wallWidth = width;
                wallHeight = height;
                initialize();
                // The old position may fall inside a wall at the new spacing, so the player
                // returns to the corner just inside the border.
                playerI = 1;
                playerJ = 1;
            }
        }
        static void createMap(ref Maze maze, ref bool newMap, ref int playerI, ref int playerJ)
        {
            // Uses the two-argument constructor, which seeds from Environment.TickCount, so each
            // restart usually lands in a different room.
            maze = new Maze(roomWidth, roomHeight);
            newMap = true;
            playerI = 1;
            playerJ = 1;
        }
        static bool input(string prompt, out int value)
        {
            Console.Write(prompt);
            string input = Console.ReadLine();
            // On unparsable text the message stays visible for one second before the caller
            // returns and the map is redrawn over it.
            if (Int32.TryParse(input, out value) == false)
            {
                Console.WriteLine("Invalid input.");
                System.Threading.Thread.Sleep(1000);
                return false;
            }
            return true;
        }
        static void drawPlayer(int playerI, int playerJ, bool clear = false)
        {
            Console.ForegroundColor = ConsoleColor.Cyan;
            // Two header lines are written above the map by drawMap, so map row i appears on
            // console row i+2.
            Console.SetCursorPosition(playerJ, playerI + 2);
            Console.Write(clear ? ' ' : '@');
        }
        static void movePlayer(char[,] map, ref int playerI, ref int playerJ, ConsoleKeyInfo key)
        {
            int lastPlayerI = playerI;
            int lastPlayerJ = playerJ;

            if (key.Key == ConsoleKey.LeftArrow)
            {
                playerJ--;
            }
            else if (key.Key == ConsoleKey.RightArrow)
            {
                playerJ++;
            }
            else if (key.Key == ConsoleKey.DownArrow)
            {
                playerI++;
            }
            else if (key.Key == ConsoleKey.UpArrow)
            {
                playerI--;
            }
            // Any non-zero character (border, post or wall segment) blocks the move, and the
            // previous position is restored; non-arrow keys leave the position unchanged.
            if (map[playerI, playerJ] != (char)0)
            {
                playerI = lastPlayerI;
                playerJ = lastPlayerJ;
            }
        }
        static bool moveMap(Maze maze, ref int playerI, ref int playerJ)
        {
            bool newMap = false;
            // The player can reach an edge row or column only through a border opening, since
            // every other edge cell is blocked.
            if (playerI == 0)
            {
                move(maze, Direction.North);
                newMap = true;
                // The player reappears one cell inside the opposite border, which lines up with
                // that side's opening because the border is symmetric.
                playerI = mapHeight - 2;
            }
            else if (playerI == mapHeight - 1)
            {
                move(maze, Direction.South);
                newMap = true;
                playerI = 1;
            }
            else if (playerJ == 0)
            {
                move(maze, Direction.West);
                newMap = true;
                playerJ = mapWidth - 2;
            }
            else if (playerJ == mapWidth - 1)
            {
                move(maze, Direction.East);
                newMap = true;
                playerJ = 1;
            }

            return newMap;
        }
        static char[,] drawMap(Maze maze)
        {
            // Clearing first means the header always starts at the top, matching the +2 offset
            // used by drawPlayer.
            Console.Clear();

            Console.ForegroundColor = ConsoleColor.White;
            Console.WriteLine("Arrow keys to move; 'Esc' to quit; 'h' for help.");
            Console.ForegroundColor = ConsoleColor.Yellow;
            Console.WriteLine($"Room number: {maze.RoomNumber}");

            Direction[,] room = maze.GenerateRoom();

            char[,] map = generateMap(room);
            for (int i = 0; i < mapHeight; i++)
            {
                for (int j = 0; j < mapWidth; j++)
                {
                    char tile = map[i, j];
                    switch (tile)
                    {
                        case 'X': Console.ForegroundColor = ConsoleColor.Blue; break;
                        case 'O': Console.ForegroundColor = ConsoleColor.DarkGreen; break;
                        case '-': case '|': Console.ForegroundColor = ConsoleColor.Red; break;
                        // Empty cells hold the default char 0 and are printed as spaces, while the
                        // returned map keeps the 0 that movePlayer treats as walkable.
                        case (char)0: tile = ' '; break;
                    }
                    Console.Write(tile);
                }
                Console.WriteLine();
            }
            return map;
        }
        static char[,] generateMap(Direction[,] room)
        {
            // Works on a copy so wall segments of one room never leak into baseMap and the next
            // room starts from bare border and posts.
            char[,] map = (char[,])baseMap.Clone();            

            for (int i = 0; i < roomHeight; i++)
            {
                for (int j = 0; j < roomWidth; j++)
                {
                    Direction direction = room[i, j];
                    int postI = (i + 1) * (wallHeight + 1);
                    int postJ = (j + 1) * (wallWidth + 1);
                    switch (direction)
                    {
                        case Direction.North:
                            // A vertical segment of wallHeight cells fills the whole gap up to the
                            // next post or border row; with defaults a North post at row 3 marks
                            // rows 2 and 1.
                            for (int x = 1; x <= wallHeight; x++)
                            {
                                map[postI - x, postJ] = '|';
                            }
                            break;
                        case Direction.East:
                            // An East segment from a post at column 4 with the default wallWidth 3
                            // marks columns 5, 6 and 7, stopping just before the next post at 8.
                            for (int x = 1; x <= wallWidth; x++)
                            {
                                map[postI, postJ + x] = '-';
                            }
                            break;
                        case Direction.South:
                            for (int x = 1; x <= wallHeight; x++)
                            {
                                map[postI + x, postJ] = '|';
                            }
                            break;
                        case Direction.West:
                            for (int x = 1; x <= wallWidth; x++)
                            {
                                map[postI, postJ - x] = '-';
                            }
                            break;
                    }
                }
            }

            return map;
        }
    }
}
