// Stand-in for the kiosk's web services: the wayfinding SOAP 1.1 service, answering in the shapes the kiosk's
// client reads (the namespace of each answer is the one its request came in).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using Newtonsoft.Json.Linq;

namespace KioskServices
{
    public static class SoapService
    {
        private static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        private static readonly XNamespace Xsi = "http://www.w3.org/2001/XMLSchema-instance";
        private static readonly XNamespace TypesNs = "http://api.synoria.com";
        private const string FAULT_PREFIX = "System.Web.Services.Protocols.SoapException: Server was unable to process request. ---> System.Exception: ";

        public static string Handle(ProjectData data, string dataDir, string requestXml, out int status)
        {
            XElement op = XDocument.Parse(requestXml).Root.Element(Soap + "Body").Elements().First();
            XNamespace ns = op.Name.Namespace;
            Func<string, string> arg = part => op.Elements().Where(e => e.Name.LocalName == part).Select(e => e.Value).FirstOrDefault();
            object result;
            try
            {
                switch (op.Name.LocalName)
                {
                    case "ConnectionTest":
                        result = "true";
                        break;
                    case "GetGroupedDestinationsAndPoi":
                        result = GroupedDestinations(data.GetProject(arg("ProjectUniqueId")), arg("BuildingID")).ToString();
                        break;
                    case "GetMapImageUrls":
                        result = MapImageUrls(data.GetProject(arg("ProjectUniqueId"))).ToString();
                        break;
                    case "GetPoiImages":
                        // The members of ImageEx are in the namespace of its type, not of the operation.
                        result = data.GetProject(arg("ProjectUniqueId")).poiImages.Select(image => new XElement(ns + "ImageEx",
                            new XElement(TypesNs + "Name", System.IO.Path.GetFileNameWithoutExtension(image)),
                            new XElement(TypesNs + "ImageName", image),
                            new XElement(TypesNs + "ImagePath", image),
                            new XElement(TypesNs + "ImageData", Convert.ToBase64String(File.ReadAllBytes(System.IO.Path.Combine(dataDir, image)))))).ToList();
                        break;
                    case "GetPath":
                        result = Route(data.GetProject(arg("ProjectUniqueId")), int.Parse(arg("StartFloor")), arg("StartLocation"),
                            int.Parse(arg("EndFloor")), arg("EndLocation"), ns);
                        break;
                    default:
                        throw new SoapFault("Unknown operation " + op.Name.LocalName);
                }
            }
            catch (SoapFault fault)
            {
                status = 500;
                return Envelope(new XElement(Soap + "Fault",
                    new XElement("faultcode", "soap:Server"),
                    new XElement("faultstring", FAULT_PREFIX + fault.Message),
                    new XElement("detail")));
            }

            status = 200;
            string name = op.Name.LocalName;
            return Envelope(new XElement(ns + (name + "Response"), new XElement(ns + (name + "Result"), result)));
        }

        private static string Envelope(XElement content)
        {
            var envelope = new XElement(Soap + "Envelope",
                new XAttribute(XNamespace.Xmlns + "soap", Soap),
                new XAttribute(XNamespace.Xmlns + "xsi", Xsi),
                new XElement(Soap + "Body", content));
            return "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + envelope.ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>
        /// Destinations.Groups and Destinations.Other, each a map of group name to destinations; those without a
        /// group are in Other's "NoGroupOrDepartment". Descriptions travel as Base64.
        /// </summary>
        private static JObject GroupedDestinations(ProjectData.Project project, string buildingId)
        {
            var groups = new JObject();
            var other = new JObject { { "NoGroupOrDepartment", new JArray() } };
            foreach (ProjectData.Destination d in project.destinations)
            {
                ProjectData.Node node = project.GetNode(d.node);
                JObject target = d.group == null ? other : groups;
                string group = d.group ?? "NoGroupOrDepartment";
                if (target[group] == null)
                    target[group] = new JArray();
                ((JArray)target[group]).Add(new JObject
                {
                    { "x", node.X.ToString(CultureInfo.InvariantCulture) },
                    { "y", node.Y.ToString(CultureInfo.InvariantCulture) },
                    { "name", d.name },
                    { "isDestination", true },
                    { "BuildingID", buildingId },
                    { "FloorNumber", node.Floor.ToString(CultureInfo.InvariantCulture) },
                    { "Description", Convert.ToBase64String(Encoding.UTF8.GetBytes(d.description ?? "")) },
                    { "Category", d.category ?? "" },
                    { "IsKiosk", d.kiosk }
                });
            }
            return new JObject { { "Destinations", new JObject { { "Groups", groups }, { "Other", other } } } };
        }

        private static JArray MapImageUrls(ProjectData.Project project)
        {
            return new JArray(project.floors.Select(f => new JObject
            {
                { "FloorNumber", f.number },
                { "FloorName", f.name },
                { "Url", "/maps/" + project.id + "/" + f.number + ".png" }
            }));
        }

        /// <summary>
        /// The shortest route between the points, as the kiosk reads it: for each floor the direction texts (steps
        /// joined by ";") and the path nodes "{x;y;floor}"; between floors "Departing floor", the lift ride and
        /// "Arrive at floor".
        /// </summary>
        private static List<XElement> Route(ProjectData.Project project, int startFloor, string startLocation, int endFloor, string endLocation, XNamespace ns)
        {
            ProjectData.Node from = NodeAt(project, startFloor, startLocation);
            ProjectData.Node to = NodeAt(project, endFloor, endLocation);
            List<ProjectData.Node> route = from == null || to == null ? null : project.Route(from, to);
            if (route == null)
                throw new SoapFault("Path not found");

            // One part a floor: a lift ride ends a part.
            var parts = new List<List<ProjectData.Node>> { new List<ProjectData.Node> { route[0] } };
            for (int i = 1; i < route.Count; i++)
            {
                if (route[i].Floor != route[i - 1].Floor)
                    parts.Add(new List<ProjectData.Node>());
                parts.Last().Add(route[i]);
            }

            Func<string, XElement> directions = text => Typed(ns, "Directions", new XElement(ns + "Text", text), new XElement(ns + "isSingleElevatorPathUsed", "false"));
            var result = new List<XElement>();
            for (int p = 0; p < parts.Count; p++)
            {
                List<ProjectData.Node> part = parts[p];
                var steps = new List<string>();
                if (p == 0)
                    steps.Add("Start at " + NameAt(project, part[0], "your location"));
                for (int i = 1; i < part.Count; i++)
                {
                    string walk = "Walk " + Math.Round(ProjectData.Distance(part[i - 1], part[i]) * project.metersPerPixel) + " m";
                    steps.Add(i + 1 < part.Count ? walk + ", then " + Turn(part[i - 1], part[i], part[i + 1]) : walk);
                }
                if (p + 1 < parts.Count)
                {
                    ProjectData.Node next = parts[p + 1][0];
                    ProjectData.Lift lift = project.LiftBetween(part.Last().Id, next.Id);
                    ProjectData.Floor floor = project.GetFloor(next.Floor);
                    steps.Add("Take the " + lift.name + " to the " + (floor == null ? "floor " + next.Floor : floor.name));
                }
                else
                {
                    steps.Add("Arrive at " + NameAt(project, part.Last(), "your destination"));
                }

                result.Add(directions(string.Join(";", steps)));
                result.Add(Typed(ns, "FloorPathInfo", new XElement(ns + "FloorNumber", part[0].Floor),
                    new XElement(ns + "PathNodes", part.Select(n => new XElement(ns + "string",
                        "{" + n.X.ToString(CultureInfo.InvariantCulture) + ";" + n.Y.ToString(CultureInfo.InvariantCulture) + ";" + n.Floor + "}")))));
                if (p + 1 < parts.Count)
                {
                    int nextFloor = parts[p + 1][0].Floor;
                    result.Add(directions("Departing floor " + part[0].Floor));
                    result.Add(Typed(ns, "CheminFloorLiftType", new XElement(ns + "sFloorNum", part[0].Floor), new XElement(ns + "eFloorNum", nextFloor),
                        new XElement(ns + "LiftType", project.LiftBetween(part.Last().Id, parts[p + 1][0].Id).type)));
                    result.Add(directions("Arrive at floor " + nextFloor));
                }
            }
            return result;
        }

        private static XElement Typed(XNamespace ns, string type, params object[] content)
        {
            return new XElement(ns + "anyType", new XAttribute(Xsi + "type", type), content);
        }

        /// <summary>
        /// The node nearest to "x,y" on the floor.
        /// </summary>
        private static ProjectData.Node NodeAt(ProjectData.Project project, int floor, string location)
        {
            string[] xy = (location ?? "").Split(',', ';');
            double x, y;
            if (xy.Length < 2 || !double.TryParse(xy[0], NumberStyles.Float, CultureInfo.InvariantCulture, out x) ||
                !double.TryParse(xy[1], NumberStyles.Float, CultureInfo.InvariantCulture, out y))
                throw new SoapFault("Not a location: " + location);
            return project.Nearest(floor, x, y);
        }

        private static string NameAt(ProjectData.Project project, ProjectData.Node node, string otherwise)
        {
            ProjectData.Destination d = project.DestinationAt(node.Id);
            return d == null ? otherwise : d.name;
        }

        /// <summary>
        /// The turn at b on the way a, b, c. The map's y grows downwards, so a positive cross product turns right.
        /// </summary>
        private static string Turn(ProjectData.Node a, ProjectData.Node b, ProjectData.Node c)
        {
            double ux = b.X - a.X, uy = b.Y - a.Y, vx = c.X - b.X, vy = c.Y - b.Y;
            double angle = Math.Atan2(ux * vy - uy * vx, ux * vx + uy * vy) * 180 / Math.PI;
            if (Math.Abs(angle) < 30)
                return "continue straight";
            return angle > 0 ? "turn right" : "turn left";
        }
    }
}
