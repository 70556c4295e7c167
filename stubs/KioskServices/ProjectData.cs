// Stand-in for the kiosk's web services: the project data file and shortest routes over its walkways and lifts.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json;

namespace KioskServices
{
    public class ProjectData
    {
        /// <summary>A lift ride costs this much plus <see cref="LIFT_PER_FLOOR"/> a floor, in map pixels of walking.</summary>
        private const double LIFT_BASE = 200, LIFT_PER_FLOOR = 50;

        public UpdateInfo update;
        public List<Project> projects = new List<Project>();

        public class UpdateInfo
        {
            public string version, file, date;
            public bool required;
        }

        public class Floor
        {
            public int number;
            public string name, image;
        }

        public class Lift
        {
            public string name, type;
            public List<string> stops = new List<string>();
        }

        public class Destination
        {
            public string name, node, group, category, description;
            public bool kiosk;
        }

        public class Node
        {
            public string Id;
            public double X, Y;
            public int Floor;
        }

        public class Project
        {
            public string id, name;
            public bool active;
            public double metersPerPixel = 0.05;
            public List<Floor> floors = new List<Floor>();
            public Dictionary<string, double[]> nodes = new Dictionary<string, double[]>();
            public List<string[]> walkways = new List<string[]>();
            public List<Lift> lifts = new List<Lift>();
            public List<Destination> destinations = new List<Destination>();
            public List<string> poiImages = new List<string>();

            public Node GetNode(string id)
            {
                double[] n = nodes[id];
                return new Node { Id = id, X = n[0], Y = n[1], Floor = (int)n[2] };
            }

            public Floor GetFloor(int number)
            {
                return floors.FirstOrDefault(f => f.number == number);
            }

            public Destination DestinationAt(string nodeId)
            {
                return destinations.FirstOrDefault(d => d.node == nodeId);
            }

            public Lift LiftBetween(string a, string b)
            {
                return lifts.FirstOrDefault(l => l.stops.Contains(a) && l.stops.Contains(b));
            }

            /// <summary>
            /// The node on the floor closest to the point.
            /// </summary>
            public Node Nearest(int floor, double x, double y)
            {
                return nodes.Keys.Select(GetNode).Where(n => n.Floor == floor)
                    .OrderBy(n => (n.X - x) * (n.X - x) + (n.Y - y) * (n.Y - y)).FirstOrDefault();
            }

            /// <summary>
            /// The shortest route (Dijkstra) over the walkways, each as long as it is on the map, and the lifts;
            /// null where the end can't be reached.
            /// </summary>
            public List<Node> Route(Node from, Node to)
            {
                var edges = nodes.Keys.ToDictionary(k => k, k => new List<KeyValuePair<string, double>>());
                foreach (string[] w in walkways)
                {
                    double length = Distance(GetNode(w[0]), GetNode(w[1]));
                    edges[w[0]].Add(new KeyValuePair<string, double>(w[1], length));
                    edges[w[1]].Add(new KeyValuePair<string, double>(w[0], length));
                }
                foreach (Lift lift in lifts)
                    foreach (string a in lift.stops)
                        foreach (string b in lift.stops.Where(b => b != a))
                            edges[a].Add(new KeyValuePair<string, double>(b, LIFT_BASE + LIFT_PER_FLOOR * Math.Abs(GetNode(a).Floor - GetNode(b).Floor)));

                var distance = new Dictionary<string, double> { { from.Id, 0 } };
                var previous = new Dictionary<string, string>();
                var open = new HashSet<string> { from.Id };
                while (open.Count > 0)
                {
                    string current = open.OrderBy(n => distance[n]).First();
                    open.Remove(current);
                    if (current == to.Id)
                        break;
                    foreach (KeyValuePair<string, double> edge in edges[current])
                    {
                        double d = distance[current] + edge.Value;
                        double known;
                        if (!distance.TryGetValue(edge.Key, out known) || d < known)
                        {
                            distance[edge.Key] = d;
                            previous[edge.Key] = current;
                            open.Add(edge.Key);
                        }
                    }
                }

                if (!distance.ContainsKey(to.Id))
                    return null;
                var route = new List<Node>();
                for (string n = to.Id; n != null; n = previous.ContainsKey(n) ? previous[n] : null)
                    route.Insert(0, GetNode(n));
                return route;
            }
        }

        public static double Distance(Node a, Node b)
        {
            return Math.Sqrt((a.X - b.X) * (a.X - b.X) + (a.Y - b.Y) * (a.Y - b.Y));
        }

        public static ProjectData Load(string path)
        {
            return JsonConvert.DeserializeObject<ProjectData>(File.ReadAllText(path));
        }

        /// <summary>
        /// The project, or a fault with the texts the kiosk reacts to.
        /// </summary>
        public Project GetProject(string id)
        {
            Project project = projects.FirstOrDefault(p => p.id == id);
            if (project == null)
                throw new SoapFault("failed to load project data: " + id);
            if (!project.active)
                throw new SoapFault("This project is not active.");
            return project;
        }

        public Floor FloorImage(string projectId, string floorNumber)
        {
            Project project = projects.FirstOrDefault(p => p.id == projectId && p.active);
            int number;
            return project == null || !int.TryParse(floorNumber, out number) ? null : project.GetFloor(number);
        }
    }

    public class SoapFault : Exception
    {
        public SoapFault(string message) : base(message)
        {
        }
    }
}
