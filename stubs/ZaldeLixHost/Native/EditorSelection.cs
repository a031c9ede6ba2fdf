// Stand-in for the CAD program's selection sets (not rebuilt here): ssget by typed picks, windows
// and fences or by mode (all, window, crossing, polygons, fence, implied), filtered by typed
// values; the sets are named by two machine words, and the input reactors hear what is added,
// removed and finally selected.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;
using static ZaldeLix.Host.EditorHost;

namespace ZaldeLix.Host
{
    public static unsafe partial class Native
    {
        /// <summary>How an object came into a set (the selection method codes) and where it was hit.</summary>
        private sealed class Picked
        {
            public ObjectId Id;
            public short Method;
            public Point3d[] Points = new Point3d[0];
        }

        private const short NonGraphical = 0, PickPoint = 1, Window = 2, Crossing = 3, Fence = 4;

        private static readonly Dictionary<long, List<Picked>> s_sets = new Dictionary<long, List<Picked>>();
        private static long s_nextSet;
        private static List<Picked> s_pickfirst;

        /// <summary>The API's functions that answer a typed keyword and other typed text at a selection prompt.</summary>
        private static delegate*<char*, resbuf*> s_keywordCallback, s_otherCallback;

        public static int zcedSSSetKwordCallbackPtr(delegate*<char*, resbuf*> callback)
        {
            s_keywordCallback = callback;
            return RTNORM;
        }

        public static int zcedSSSetOtherCallbackPtr(delegate*<char*, resbuf*> callback)
        {
            s_otherCallback = callback;
            return RTNORM;
        }

        private static Entity EntityOf(ObjectId id) => id.IsErased ? null : id.GetObject(OpenMode.ForRead) as Entity;

        private static List<Picked> SetOf(long* name) =>
            name != null && s_sets.TryGetValue(name[0], out List<Picked> set) ? set : null;

        private static void Name(List<Picked> set, long* name)
        {
            s_sets.Add(++s_nextSet, set);
            name[0] = s_nextSet;
            name[1] = 0;
        }

        /// <summary>
        /// Selects entities of the current space. Mode null or controls only (":S" single, ":D"
        /// duplicates, ":$" prompts given in pt1, ":?" other text to the API): the user picks, and
        /// the keywords armed by initget are answered by the API; "X"/"A" all; "W"/"C" window
        /// or crossing between the corners pt1 and pt2; "WP"/"CP"/"F" polygon or fence through
        /// the points of the result buffer pt1; "I" the implied selection. RTERROR when nothing
        /// is selected.
        /// </summary>
        public static int zcedSSGet(char* mode, void* pt1, void* pt2, resbuf* filter, long* ss)
        {
            TakeInitGet(out _, out Keywords keywords);
            string text = mode == null ? "" : new string(mode);
            int colon = text.IndexOf(':');
            string kind = (colon < 0 ? text : text.Substring(0, colon)).Trim().ToUpperInvariant();
            string controls = colon < 0 ? "" : text.Substring(colon);
            TypedValue[] rules = filter == null ? null : Marshaler.ResbufToTypedValues((IntPtr)filter);
            bool single = controls.Contains(":S"), duplicates = controls.Contains(":D");
            int flags = (single ? 16 : 0) | (duplicates ? 2 : 0);
            string[] prompts = controls.Contains(":$") && pt1 != null
                ? new[] { new string(((char**)pt1)[0]), ((char**)pt1)[1] == null ? null : new string(((char**)pt1)[1]) } : null;
            List<Point3d> points = new List<Point3d>();
            if (kind == "W" || kind == "C")
                points.AddRange(new[] { new Point3d(((double*)pt1)[0], ((double*)pt1)[1], ((double*)pt1)[2]), new Point3d(((double*)pt2)[0], ((double*)pt2)[1], ((double*)pt2)[2]) });
            else if (kind == "WP" || kind == "CP" || kind == "F")
                points.AddRange(Marshaler.ResbufToTypedValues((IntPtr)pt1).Select(v => (Point3d)v.Value));

            ZcGePoint3dArray* nativePoints = ZcGePoint3dArray.Create(points);
            fixed (char* p = prompts?[0], c = controls, k = keywords.Text)
                foreach (IntPtr r in Listeners(Events.PromptingForSelection))
                    if (V(r)->beginSSGet != null) V(r)->beginSSGet(r.ToPointer(), p, flags, k, c, nativePoints, filter);
            Free(nativePoints->data);
            Free(nativePoints);

            List<Picked> set = new List<Picked>();
            int status = RTNORM;
            switch (kind)
            {
                case "X":
                case "A":
                    Add(set, flags, Entities().Where(e => Matches(e, rules)).Select(e => new Picked { Id = e.ObjectId, Method = NonGraphical }), duplicates);
                    break;
                case "W":
                case "C":
                case "WP":
                case "CP":
                    Add(set, flags, Enclosed(kind, points, rules), duplicates);
                    break;
                case "F":
                    Add(set, flags, Fenced(points, rules), duplicates);
                    break;
                case "I":
                    if (s_pickfirst != null)
                        Add(set, flags | 32, s_pickfirst.Where(x => Matches(EntityOf(x.Id), rules)), duplicates);
                    break;
                default:
                    if (s_pickfirst != null && s_pickfirst.Count > 0)
                        Add(set, flags |= 32, s_pickfirst.Where(x => Matches(EntityOf(x.Id), rules)), duplicates);
                    else
                        status = SelectInteractively(set, flags, rules, prompts, single, duplicates, keywords, controls.Contains(":?"));
                    s_pickfirst = null;
                    break;
            }
            if (status == RTNORM && set.Count == 0)
                status = RTERROR;

            ZcDbObjectIdArray* ids = ZcDbObjectIdArray.Create(set.Select(x => x.Id));
            foreach (IntPtr r in Listeners(Events.PromptForSelectionEnding))
                if (V(r)->endSSGetFilter != null) V(r)->endSSGetFilter(r.ToPointer(), (Zcad.PromptStatus)status, flags, null, ids);
            foreach (IntPtr r in Listeners(Events.PromptedForSelection))
                if (V(r)->endSSGet != null) V(r)->endSSGet(r.ToPointer(), (Zcad.PromptStatus)status, ids);
            ZcDbObjectIdArray.Free(ids);
            if (status == RTNORM)
                Name(set, ss);
            return status;
        }

        /// <summary>
        /// Typed picks until Enter: a point picks the entity under it, "W"/"C" ask for two corners,
        /// "F" for fence points, "ALL" takes everything, "R" switches to removing, "A" back to adding.
        /// A keyword, or other text when the API asks for it, goes to the API, and the entities it
        /// gives back are taken.
        /// </summary>
        private static int SelectInteractively(List<Picked> set, int flags, TypedValue[] rules, string[] prompts, bool single, bool duplicates, Keywords keywords, bool other)
        {
            string addPrompt = prompts?[0] ?? "Select objects: ", removePrompt = prompts?[1] ?? "Remove objects: ";
            bool removing = false;
            try
            {
                while (true)
                {
                    string line = AskMore(removing ? removePrompt : addPrompt);
                    if (line.Length == 0)
                        return RTNORM;
                    string word = line.ToUpperInvariant();
                    IEnumerable<Picked> batch;
                    if (word == "R" || word == "REMOVE" || word == "A" || word == "ADD")
                    {
                        removing = word.StartsWith("R", StringComparison.Ordinal);
                        continue;
                    }
                    if (word == "W" || word == "C")
                    {
                        Point3d a, b;
                        if (!TryPoint(AskMore("Specify first corner: "), out a) || !TryPoint(AskMore("Specify opposite corner: "), out b))
                        {
                            CommandLine.Write("Invalid point." + NL);
                            continue;
                        }
                        batch = Enclosed(word, new List<Point3d> { a, b }, rules);
                    }
                    else if (word == "F" || word == "FENCE")
                    {
                        List<Point3d> fence = new List<Point3d>();
                        Point3d p;
                        string answer;
                        while ((answer = AskMore("Specify fence point: ")).Length > 0)
                            if (TryPoint(answer, out p))
                                fence.Add(p);
                        batch = Fenced(fence, rules);
                    }
                    else if (word == "ALL")
                        batch = Entities().Where(e => Matches(e, rules)).Select(e => new Picked { Id = e.ObjectId, Method = NonGraphical });
                    else if (TryPoint(line, out Point3d pick))
                    {
                        if (!InputPoint(ref pick))
                            continue;
                        Entity e = PickAt(pick);
                        batch = e != null && Matches(e, rules) ? new[] { new Picked { Id = e.ObjectId, Method = PickPoint, Points = new[] { pick } } } : new Picked[0];
                    }
                    else if (keywords.Match(line) is int keyword && keyword >= 0 && s_keywordCallback != null)
                        batch = Answered(s_keywordCallback, keywords.Global(keyword));
                    else if (other && s_otherCallback != null)
                        batch = Answered(s_otherCallback, line);
                    else
                    {
                        CommandLine.Write("*Invalid selection*" + NL);
                        continue;
                    }
                    if (removing)
                        Remove(set, flags, batch.Select(x => x.Id).ToList());
                    else
                        Add(set, flags, batch, duplicates, true);
                    if (single && set.Count > 0)
                        return RTNORM;
                }
            }
            catch (OperationCanceledException)
            {
                return RTCAN;
            }
        }

        /// <summary>Hands typed text to the API; the entity names in the list it gives back are taken.</summary>
        private static IEnumerable<Picked> Answered(delegate*<char*, resbuf*> callback, string text)
        {
            resbuf* answer;
            fixed (char* t = text)
                answer = callback(t);
            TypedValue[] values = Marshaler.ResbufToTypedValues((IntPtr)answer);
            Marshaler.FreeResbuf((IntPtr)answer);
            return values.Where(v => v.TypeCode == 5006).Select(v => new Picked { Id = (ObjectId)v.Value, Method = NonGraphical });
        }

        /// <summary>Adds a batch (without repeats unless duplicates are allowed) and tells the reactors.</summary>
        private static void Add(List<Picked> set, int flags, IEnumerable<Picked> batch, bool duplicates, bool echo = false)
        {
            List<Picked> added = batch.Where(x => duplicates || !set.Any(s => s.Id == x.Id)).ToList();
            if (!duplicates)
                added = added.GroupBy(x => x.Id).Select(g => g.First()).ToList();
            set.AddRange(added);
            if (echo)
                CommandLine.Write(added.Count + " found" + NL);
            ZcDbObjectIdArray* all = ZcDbObjectIdArray.Create(set.Select(x => x.Id));
            ZcDbObjectIdArray* sub = ZcDbObjectIdArray.Create(added.Select(x => x.Id));
            foreach (IntPtr r in Listeners(Events.SelectionAdded))
                if (V(r)->ssgetAddFilter != null) V(r)->ssgetAddFilter(r.ToPointer(), flags, null, all, sub);
            ZcDbObjectIdArray.Free(all);
            ZcDbObjectIdArray.Free(sub);
        }

        private static void Remove(List<Picked> set, int flags, List<ObjectId> ids)
        {
            List<int> indexes = Enumerable.Range(0, set.Count).Where(i => ids.Contains(set[i].Id)).ToList();
            ZcDbObjectIdArray* all = ZcDbObjectIdArray.Create(set.Select(x => x.Id));
            ZcDbObjectIdArray* removed = ZcDbObjectIdArray.Create(indexes.Select(i => set[i].Id));
            // The indexes into the set travel as an int array of the same layout as the id array.
            ZcDbObjectIdArray* at = ZcDbObjectIdArray.Create(indexes.Select(i => new ObjectId(new IntPtr(i))));
            foreach (IntPtr r in Listeners(Events.SelectionRemoved))
                if (V(r)->ssgetRemoveFilter != null) V(r)->ssgetRemoveFilter(r.ToPointer(), flags, null, all, removed, at, null);
            ZcDbObjectIdArray.Free(all);
            ZcDbObjectIdArray.Free(removed);
            ZcDbObjectIdArray.Free(at);
            for (int i = indexes.Count - 1; i >= 0; i--)
                set.RemoveAt(indexes[i]);
            CommandLine.Write(indexes.Count + " removed, " + set.Count + " total" + NL);
        }

        /// <summary>
        /// Window modes take what lies wholly inside, crossing modes also what the border crosses.
        /// Two points make a rectangle, more a polygon.
        /// </summary>
        private static IEnumerable<Picked> Enclosed(string kind, List<Point3d> points, TypedValue[] rules)
        {
            List<Point3d> polygon = points.Count == 2
                ? new List<Point3d> { points[0], new Point3d(points[1].X, points[0].Y, 0), points[1], new Point3d(points[0].X, points[1].Y, 0) }
                : points;
            List<Point3d> border = polygon.Concat(new[] { polygon[0] }).ToList();
            bool crossing = kind.StartsWith("C", StringComparison.Ordinal);
            foreach (Entity e in Entities().Where(e => Matches(e, rules)).ToList())
            {
                Point3d[] outline = Outline(e);
                if (outline.Length == 0)
                    continue;
                bool inside = outline.All(p => Inside(polygon, p));
                if (inside || crossing && (outline.Any(p => Inside(polygon, p)) || Crossings(outline, border).Count > 0))
                    yield return new Picked { Id = e.ObjectId, Method = crossing ? Crossing : Window, Points = polygon.ToArray() };
            }
        }

        private static IEnumerable<Picked> Fenced(List<Point3d> fence, TypedValue[] rules)
        {
            foreach (Entity e in Entities().Where(e => Matches(e, rules)).ToList())
            {
                List<Point3d> hits = Crossings(Outline(e), fence);
                if (hits.Count > 0)
                    yield return new Picked { Id = e.ObjectId, Method = Fence, Points = hits.ToArray() };
            }
        }

        // ---- filters ----

        /// <summary>
        /// Whether an entity passes a filter: group 0 names the entity type, 8 the layer (both with
        /// * and ? wildcards and comma lists); -4 "&lt;AND"/"&lt;OR"/"&lt;NOT" group the tests up
        /// to "AND&gt;"/"OR&gt;"/"NOT&gt;"; the tests at the top level must all hold.
        /// </summary>
        private static bool Matches(Entity e, TypedValue[] rules)
        {
            if (e == null)
                return false;
            if (rules == null || rules.Length == 0)
                return true;
            int i = 0;
            bool all = true;
            while (i < rules.Length)
                all &= Test(e, rules, ref i);
            return all;
        }

        private static bool Test(Entity e, TypedValue[] rules, ref int i)
        {
            TypedValue rule = rules[i++];
            string value = Convert.ToString(rule.Value, System.Globalization.CultureInfo.InvariantCulture) ?? "";
            switch (rule.TypeCode)
            {
                case 0: return Wildcard(value, DxfName(e));
                case 8: return Wildcard(value, e.Layer);
                case -4:
                    string op = value.Trim().ToUpperInvariant();
                    if (!op.StartsWith("<", StringComparison.Ordinal))
                        throw new EvnoTec.ZaldeLix.Runtime.Exception(ErrorStatus.InvalidInput, "unbalanced filter");
                    string close = op.Substring(1) + ">";
                    List<bool> parts = new List<bool>();
                    while (i < rules.Length && !(rules[i].TypeCode == -4 && string.Equals(Convert.ToString(rules[i].Value).Trim(), close, StringComparison.OrdinalIgnoreCase)))
                        parts.Add(Test(e, rules, ref i));
                    i++;
                    switch (op)
                    {
                        case "<AND": return parts.All(x => x);
                        case "<OR": return parts.Any(x => x);
                        case "<XOR": return parts.Count(x => x) == 1;
                        case "<NOT": return !parts.All(x => x);
                    }
                    throw new EvnoTec.ZaldeLix.Runtime.Exception(ErrorStatus.InvalidInput, "unknown filter operator " + op);
            }
            return true;
        }

        private static bool Wildcard(string pattern, string text)
        {
            foreach (string alternative in pattern.Split(','))
            {
                string regex = "^" + Regex.Escape(alternative.Trim()).Replace("\\*", ".*").Replace("\\?", ".") + "$";
                if (Regex.IsMatch(text ?? "", regex, RegexOptions.IgnoreCase))
                    return true;
            }
            return false;
        }

        // ---- the sets by name ----

        public static int zcedSSLength(long* ss, int* length)
        {
            List<Picked> set = SetOf(ss);
            *length = set?.Count ?? 0;
            return set == null ? RTERROR : RTNORM;
        }

        public static int zcedSSName(long* ss, int index, ZcDbObjectId* id)
        {
            List<Picked> set = SetOf(ss);
            if (set == null || index < 0 || index >= set.Count)
                return RTERROR;
            id->m_id = set[index].Id.OldIdPtr.ToInt32();
            return RTNORM;
        }

        /// <summary>How an object was selected: method (5003), id (5006), marker (5010), then the points hit (5009).</summary>
        public static int zcedSSNameX(resbuf** result, long* ss, int index)
        {
            List<Picked> set = SetOf(ss);
            if (set == null || index < 0 || index >= set.Count)
                return RTERROR;
            Picked x = set[index];
            List<TypedValue> values = new List<TypedValue> { new TypedValue(5003, x.Method), new TypedValue(5006, x.Id), new TypedValue(5010, 0) };
            values.AddRange(x.Points.Select(p => new TypedValue(5009, p)));
            *result = (resbuf*)Marshaler.TypedValuesToResbuf(values.ToArray());
            return RTNORM;
        }

        /// <summary>Adds an object to a set (a new set when ss is null); a null id makes an empty set.</summary>
        public static int zcedSSAdd(ZcDbObjectId* id, long* ss, long* result)
        {
            List<Picked> set = SetOf(ss);
            if (set == null)
            {
                set = new List<Picked>();
                Name(set, result);
            }
            else if (result != ss)
            {
                result[0] = ss[0];
                result[1] = ss[1];
            }
            if (id != null)
                set.Add(new Picked { Id = new ObjectId(new IntPtr(id->m_id)), Method = NonGraphical });
            return RTNORM;
        }

        public static int zcedSSFree(long* ss)
        {
            if (ss == null || !s_sets.Remove(ss[0]))
                return RTERROR;
            return RTNORM;
        }

        /// <summary>Makes a set the implied (pickfirst) selection; the next selection prompt takes it.</summary>
        public static int zcedSSSetFirst(long* ss)
        {
            List<Picked> set = SetOf(ss);
            s_pickfirst = set?.Select(x => new Picked { Id = x.Id, Method = NonGraphical }).ToList();
            return RTNORM;
        }
    }
}
