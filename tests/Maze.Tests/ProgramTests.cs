/*
 * Tests the maze console game in two ways. Most tests call Program's private static methods and
 * fields through reflection on a fresh default state and check the map, the moves and the room
 * changes. The rest start the built game under `script` so that it gets a pseudo-terminal, then
 * type keys and read its screen. The constructor must run before any reflected call, because
 * Program keeps its sizes and map dimensions in statics that earlier tests may have changed.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;

namespace Maze
{
    /// <summary>
    /// Drives Program's loop steps as Main joins them; its private members are reached by
    /// reflection. The keys that Console.ReadKey needs go to the real program in a terminal.
    /// </summary>
    public class ProgramTests
    {
        /// <summary>
        /// xUnit makes a new instance for each test, so this reset runs before every test.
        /// </summary>
        public ProgramTests()
        {
            // Program keeps its sizes in statics, so each test starts from the defaults.
            SetField("roomWidth", 4);
            SetField("roomHeight", 2);
            SetField("wallWidth", 3);
            SetField("wallHeight", 2);
            // initialize runs only after the four sizes are set. Later tests read mapWidth and
            // mapHeight, which for these defaults they take to be 21 and 10.
            Call("initialize");
            // Sends the game's drawing to a throwaway writer, so it stays out of the test output.
            Console.SetOut(new StringWriter());
        }

        /// <summary>
        /// Invoke writes the final values of any ref or out parameters back into args, so callers
        /// read the results from the array they passed.
        /// </summary>
        static object Call(string name, params object[] args) =>
            typeof(Program).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Static)!.Invoke(null, args)!;

        static int Field(string name) =>
            (int)typeof(Program).GetField(name, BindingFlags.NonPublic | BindingFlags.Static)!.GetValue(null)!;

        static void SetField(string name, int value) =>
            typeof(Program).GetField(name, BindingFlags.NonPublic | BindingFlags.Static)!.SetValue(null, value);

        /// <summary>
        /// Makes a key press with no character and no modifier keys, so only the ConsoleKey value
        /// matters.
        /// </summary>
        static ConsoleKeyInfo Key(ConsoleKey key) => new ConsoleKeyInfo('\0', key, false, false, false);

        static char[,] Map(Maze maze) => (char[,])Call("drawMap", maze);

        /// <summary>
        /// Runs handleSpecialKeys for key with typed as the lines read, from the player at (2, 3).
        /// Returns its arguments as it left them: maze, newMap, playerI, playerJ, key, map, playing.
        /// </summary>
        static object[] Special(ConsoleKey key, Maze maze, string typed = "")
        {
            Console.SetIn(new StringReader(typed));
            // The order must match handleSpecialKeys' parameters. newMap starts false and the
            // player starts at (2, 3), so any change to either shows that the key took effect.
            object[] args = { maze, false, 2, 3, Key(key), Map(maze), true };
            Call("handleSpecialKeys", args);
            return args;
        }

        [Fact]
        public void StartDrawsTheRoomOfItsNumberAndEscQuits()
        {
            using var player = new Player();
            // Waits for the status lines, which come before the map, and removes escape codes so
            // the text can be matched. The room number may be negative.
            string screen = Player.Plain(player.WaitFor(@"Room number: -?\d+\r?\n"));
            Assert.StartsWith("Arrow keys to move; 'Esc' to quit; 'h' for help.", screen);
            int room = int.Parse(Regex.Match(screen, @"Room number: (-?\d+)").Groups[1].Value);
            // Rebuilds the expected room from the number the game printed, using the same 4 by 2
            // size.
            char[,] map = (char[,])Call("generateMap", new Maze(4, 2, room).GenerateRoom());
            string drawn = "";
            for (int i = 0; i < Field("mapHeight"); i++)
            {
                for (int j = 0; j < Field("mapWidth"); j++)
                {
                    // Cells holding '\0' are open and appear on screen as spaces.
                    drawn += map[i, j] == 0 ? ' ' : map[i, j];
                }
                drawn += "\n";
            }
            // ESC[4;2H moves the cursor to row 4, column 2 before the '@' is printed, so the map
            // has been drawn by the time this matches.
            Assert.Contains(drawn, Player.Plain(player.WaitFor(@"\x1b\[4;2H@")).Replace("\r", ""));

            player.Press("\x1b");
            Assert.True(player.Exited());
        }

        [Fact]
        public void HelpShowsUntilAKeyIsPressed()
        {
            using var player = new Player();
            player.WaitFor("@");
            player.Press("h");
            player.WaitFor("<Press any key to continue>");
            // The pause gives the game time to draw anything more. The output must still end with
            // the prompt, which shows that the help stays up until a key is pressed.
            Thread.Sleep(500);
            Assert.EndsWith("<Press any key to continue>\r\n", player.Screen);
            player.Press(" ");
            // After the prompt, the game has to print the room status and the player again.
            Assert.Contains("Room number:", player.WaitFor(@"continue>[\s\S]*@"));
            player.Press("\x1b");
            Assert.True(player.Exited());
        }

        [Fact]
        public void ArrowKeysStopAtWallsPostsAndBorder()
        {
            char[,] map = Map(new Maze(4, 2, 7));
            var moves = new (ConsoleKey key, int i, int j)[]
            {
                (ConsoleKey.UpArrow, -1, 0), (ConsoleKey.DownArrow, 1, 0),
                (ConsoleKey.LeftArrow, 0, -1), (ConsoleKey.RightArrow, 0, 1),
            };
            // Only inner cells are used, so each neighbour index stays inside the map.
            for (int i = 1; i < Field("mapHeight") - 1; i++)
            {
                for (int j = 1; j < Field("mapWidth") - 1; j++)
                {
                    if (map[i, j] != 0) continue;
                    foreach (var move in moves)
                    {
                        object[] args = { map, i, j, Key(move.key) };
                        Call("movePlayer", args);
                        bool open = map[i + move.i, j + move.j] == 0;
                        // A move goes through only when the target cell is '\0'. For example, an
                        // Up press at (3, 5) with 'X' at (2, 5) must leave the player at (3, 5).
                        Assert.Equal(open ? (i + move.i, j + move.j) : (i, j), ((int)args[1], (int)args[2]));
                    }
                }
            }
        }

        [Fact]
        public void LeavingThroughAnOpeningEntersTheNextRoomAtTheMatchingOpening()
        {
            int height = Field("mapHeight"), width = Field("mapWidth");
            // With the default 21 by 10 map, the openings are at rows 4 to 5 on the sides and at
            // columns 9 to 11 on the top and bottom. Starting from room 5, going up gives 10005,
            // down gives -9995, right gives 6 and left gives 4. The player lands one cell inside
            // the opposite edge.
            var exits = new (int i, int j, int room, int toI, int toJ)[]
            {
                (0, 10, 10005, height - 2, 10), (height - 1, 10, -9995, 1, 10),
                (4, width - 1, 6, 4, 1), (5, 0, 4, 5, width - 2),
            };
            foreach (var exit in exits)
            {
                var maze = new Maze(4, 2, 5);
                Assert.Equal('\0', Map(maze)[exit.i, exit.j]);
                object[] args = { maze, exit.i, exit.j };
                Assert.True((bool)Call("moveMap", args));

                Assert.Equal(exit.room, maze.RoomNumber);
                Assert.Equal((exit.toI, exit.toJ), ((int)args[1], (int)args[2]));
                Assert.Equal(new Maze(4, 2, exit.room).GenerateRoom(), maze.GenerateRoom());
                // The same cell must also be open in the new room, so the two openings line up.
                Assert.Equal('\0', Map(maze)[exit.i, exit.j]);
            }
        }

        [Fact]
        public void DrawnRoomHasBorderOpeningsPostsAndOneWallAPost()
        {
            var maze = new Maze(4, 2, 42);
            char[,] map = Map(maze);
            Direction[,] room = maze.GenerateRoom();
            // Checks the side borders, which are open only at rows 4 and 5, and the top and bottom
            // borders, which are open only at columns 9 to 11.
            for (int i = 0; i < 10; i++)
            {
                bool opening = i == 4 || i == 5;
                Assert.Equal(opening ? '\0' : 'X', map[i, 0]);
                Assert.Equal(opening ? '\0' : 'X', map[i, 20]);
            }
            for (int j = 0; j < 21; j++)
            {
                bool opening = j >= 9 && j <= 11;
                Assert.Equal(opening ? '\0' : 'X', map[0, j]);
                Assert.Equal(opening ? '\0' : 'X', map[9, j]);
            }
            for (int i = 0; i < 2; i++)
            {
                for (int j = 0; j < 4; j++)
                {
                    // Posts come every wallHeight+1 = 3 rows and every wallWidth+1 = 4 columns.
                    // For example, cell (1, 3) has its post at (6, 16).
                    int postI = (i + 1) * 3, postJ = (j + 1) * 4;
                    Assert.Equal('O', map[postI, postJ]);
                    // Each cell's direction names the side of its post that carries a wall.
                    // Vertical walls are two '|' and horizontal walls are three '-'. Any direction
                    // other than North, South or East is read as West.
                    string wall = room[i, j] switch
                    {
                        Direction.North => $"{map[postI - 1, postJ]}{map[postI - 2, postJ]}",
                        Direction.South => $"{map[postI + 1, postJ]}{map[postI + 2, postJ]}",
                        Direction.East => $"{map[postI, postJ + 1]}{map[postI, postJ + 2]}{map[postI, postJ + 3]}",
                        _ => $"{map[postI, postJ - 1]}{map[postI, postJ - 2]}{map[postI, postJ - 3]}",
                    };
                    Assert.Equal(room[i, j] is Direction.North or Direction.South ? "||" : "---", wall);
                }
            }
        }

        [Fact]
        public void RKeyMakesANewMazeWithANewSeed()
        {
            var maze = new Maze(4, 2, 5);
            object[] args = Special(ConsoleKey.R, maze);
            Assert.NotSame(maze, args[0]);
            Assert.NotEqual(5, ((Maze)args[0]).Seed);
            // The result is a new map with the player at (1, 1).
            Assert.Equal((true, 1, 1), ((bool)args[1], (int)args[2], (int)args[3]));
        }

        [Fact]
        public void SKeyJumpsToARoomNumber()
        {
            var maze = new Maze(4, 2, 5);
            // The typed room number is read from the StringReader that Special installs as console
            // input.
            object[] args = Special(ConsoleKey.S, maze, "123\n");
            Assert.Equal(123, maze.RoomNumber);
            Assert.Equal(new Maze(4, 2, 123).GenerateRoom(), maze.GenerateRoom());
            Assert.Equal((true, 1, 1), ((bool)args[1], (int)args[2], (int)args[3]));
        }

        [Fact]
        public void DKeySetsTheRoomSizeInPosts()
        {
            object[] args = Special(ConsoleKey.D, new Maze(4, 2, 5), "6\n3\n");
            var maze = (Maze)args[0];
            Assert.Equal((6, 3), (maze.Width, maze.Height));
            // The expected numbers match (posts+1) × (wall size+1) + 1. That gives (6+1)×4+1 = 29
            // and (3+1)×3+1 = 13.
            Assert.Equal((29, 13), (Field("mapWidth"), Field("mapHeight")));
            Assert.Equal((true, 1, 1), ((bool)args[1], (int)args[2], (int)args[3]));
            // The last post sits one wall step in from the far borders: 12-3 = 9 and 28-4 = 24.
            Assert.Equal('O', Map(maze)[12 - 3, 28 - 4]);
        }

        [Fact]
        public void LKeySetsTheWallSizeAndPutsThePlayerBackAtTheStart()
        {
            var maze = new Maze(4, 2, 5);
            object[] args = Special(ConsoleKey.L, maze, "1\n1\n");
            Assert.Equal((1, 1), (Field("wallWidth"), Field("wallHeight")));
            // With walls one cell long the step is 2. That gives (4+1)×2+1 = 11 and (2+1)×2+1 = 7,
            // and the first post at (2, 2).
            Assert.Equal((11, 7), (Field("mapWidth"), Field("mapHeight")));
            Assert.Equal((true, 1, 1), ((bool)args[1], (int)args[2], (int)args[3]));
            Assert.Equal('O', Map(maze)[2, 2]);
        }

        [Fact]
        public void TextThatIsNoNumberChangesNothing()
        {
            var maze = new Maze(4, 2, 5);
            var output = new StringWriter();
            // For D the first value, 6, is valid and only the second one fails.
            foreach (var (key, typed) in new[] { (ConsoleKey.S, "ten\n"), (ConsoleKey.D, "6\nthree\n"), (ConsoleKey.L, "x\n") })
            {
                Console.SetOut(output);
                object[] args = Special(key, maze, typed);
                Assert.Same(maze, args[0]);
                Assert.Equal((2, 3), ((int)args[2], (int)args[3]));
            }
            // Each rejected input prints the message once, so three inputs give three messages.
            Assert.Equal(3, Regex.Matches(output.ToString(), "Invalid input.").Count);
            Assert.Equal(5, maze.RoomNumber);
            // Even the valid width typed before a bad height must leave the sizes unchanged.
            Assert.Equal((4, 2, 3, 2), (Field("roomWidth"), Field("roomHeight"), Field("wallWidth"), Field("wallHeight")));
        }

        /// <summary>The console game in a terminal of its own, as a player starts it.</summary>
        sealed class Player : IDisposable
        {
            readonly Process process;
            readonly StringBuilder screen = new StringBuilder();

            public Player()
            {
                // Console.ReadKey needs a real terminal. script -qec runs the command quietly
                // under a pseudo-terminal and returns its exit status, and its own log goes to
                // /dev/null.
                var start = new ProcessStartInfo("script", "-qec \"dotnet Maze.dll\" /dev/null")
                {
                    WorkingDirectory = AppContext.BaseDirectory,
                    RedirectStandardInput = true,
                    RedirectStandardOutput = true,
                };
                // The terminal type tells the game which escape codes it can write.
                start.Environment["TERM"] = "xterm";
                process = Process.Start(start)!;
                // Reads the output continuously until Read returns 0 at end of stream. It is a
                // background thread so it cannot keep the test run alive.
                new Thread(() =>
                {
                    var buffer = new char[4096];
                    int read;
                    while ((read = process.StandardOutput.Read(buffer, 0, buffer.Length)) > 0)
                    {
                        // The reader thread and the test thread share the builder, so both lock
                        // it.
                        lock (screen) screen.Append(buffer, 0, read);
                    }
                }) { IsBackground = true }.Start();
            }

            /// <summary>All the program has written, its colours and cursor moves left in.</summary>
            public string Screen { get { lock (screen) return screen.ToString(); } }

            /// <summary>
            /// Removes CSI sequences (ESC, '[', digits or ';' or '?', then a letter) and ESC = or
            /// ESC &gt;, which leaves the visible text.
            /// </summary>
            public static string Plain(string screen) => Regex.Replace(screen, @"\x1b(\[[0-9;?]*[A-Za-z]|[=>])", "");

            public string WaitFor(string pattern)
            {
                // Polls every 50 ms for up to 30 seconds. It returns the whole screen so far, not
                // just the part that matched.
                for (var clock = Stopwatch.StartNew(); clock.Elapsed < TimeSpan.FromSeconds(30); Thread.Sleep(50))
                {
                    string now = Screen;
                    if (Regex.IsMatch(now, pattern)) return now;
                }
                throw new TimeoutException($"'{pattern}' never showed in:\n{Screen}");
            }

            public void Press(string keys)
            {
                process.StandardInput.Write(keys);
                // Flushing sends the keys to the terminal at once, instead of leaving them in the
                // writer's buffer.
                process.StandardInput.Flush();
            }

            /// <summary>
            /// Returns false if the game is still running after 10 seconds.
            /// </summary>
            public bool Exited() => process.WaitForExit(10000);

            public void Dispose()
            {
                // Kill(true) ends the whole process tree, which includes the game that script
                // started as well as script itself.
                if (!process.HasExited) process.Kill(true);
                process.Dispose();
            }
        }
    }
}
