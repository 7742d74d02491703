/*
 * Places chart labels around their anchor points to minimise overlaps with each other, covered
 * anchors, boundary overruns and obstacle hits. ApplySettings copies the options, then Run picks
 * one of two methods. The greedy pass fixes each label in turn at the candidate with the lowest
 * weighted score against labels already placed. Simulated annealing moves conflicting labels at
 * random and keeps changes by an energy test. Energy is the sum of the weighted Count methods,
 * each of which also adds to every offending label's Conflicts; annealing moves only labels whose
 * count is above zero.
 */
using System;
using System.Collections;
using System.Drawing;
using C1.Win.C1ChartBase;

internal class LabelArranger {
    private ArrangeItem[] labels;

    private LabelPosition[] locations;
    private bool lastAccepted;
    private long cycleTime;

    private ArrangeFlags relativeLocation;

    private int maxIterations = 500;
    private System.Drawing.Rectangle[] obstacles;
    private System.Drawing.Point[] pointObstacles;

    private int fixedPenalty = 0;
    private int pointPenalty = 8;
    private int rectPenalty = 2;

    private System.Drawing.Rectangle boundary = System.Drawing.Rectangle.Empty;
    /// <summary>
    /// Fixed seed: for the same input, a new arranger makes the same annealing moves and
    /// acceptances every time.
    /// </summary>
    private System.Random random = new System.Random(42);

    /// <summary>
    /// The lowest-energy arrangement held just before an uphill move was accepted. Anneal restores
    /// it at the end if the final state is worse.
    /// </summary>
    private ArrangeItem[] bestLabels = null;
    private int bestEnergy;
    private ArrangeMode algorithm;
    private int maxUnchanged = 10;

    private int boundPenalty = 10;

    /// <summary>
    /// Copies only these four settings; the penalty weights and maxUnchanged keep their field
    /// defaults.
    /// </summary>
    public void ApplySettings(AutoLabelArrangement autoLabelArrangement)
    {
        relativeLocation = autoLabelArrangement.ArrangeOptions;
        maxIterations = autoLabelArrangement.MaxIterations;
        algorithm = autoLabelArrangement.ArrangeMethod;
        boundPenalty = autoLabelArrangement.BoundPenalty;
    }

    /// <summary>
    /// The array given to the constructor is used in place. Greedy sorts it and edits its items,
    /// while annealing replaces this reference with new arrays of copies, so the caller's original
    /// array may not hold the annealed result.
    /// </summary>
    public ArrangeItem[] Labels
    {
        get
        {
            return labels;
        }
    }

    public Rectangle[] Obstacles
    {
        get
        {
            return obstacles;
        }
        set
        {
            obstacles = value;
        }
    }

    public Point[] PointObstacles
    {
        get
        {
            return pointObstacles;
        }
        set
        {
            pointObstacles = value;
        }
    }

    public LabelArranger(ArrangeItem[] labels)
    {
        this.labels = labels;
    }

    public void Draw(Graphics g)
    {
        foreach (ArrangeItem label in labels)
        {
            label.Draw(g);
        }
    }

    /// <summary>
    /// Reading this has effects: each counting method adds to the labels' Conflicts, so repeated
    /// reads keep raising those counts.
    /// </summary>
    public int TotalEnergy
    {
        get
        {
            return RectConflicts() + PointConflicts() + BoundConflicts() + ObstacleConflicts();
        }
    }

    private int ComputeEnergy(ArrangeItem[] plotlabels)
    {
        return CountRectConflicts(plotlabels) + CountPointConflicts(plotlabels) + CountBoundConflicts(plotlabels) + CountObstacleConflicts(plotlabels);
    }

    public System.Drawing.Rectangle Boundary
    {
        get
        {
            return boundary;
        }
        set
        {
            boundary = value;
        }
    }

    private int RectConflicts()
    {
        return CountRectConflicts(null);
    }

    /// <summary>
    /// A null argument means the current labels. Each overlapping unfixed pair is seen once from
    /// each side: one such pair adds 2 to the count and 2 to each label's Conflicts, and returns 2
    /// × rectPenalty = 4. Fixed labels add fixedPenalty, which is 0, and are ignored as partners.
    /// </summary>
    private int CountRectConflicts(ArrangeItem[] plotlabels)
    {
        if (plotlabels == null)
        {
            plotlabels = labels;
        }
        int conflicts = 0;
        int n = plotlabels.Length;
        for (int i = 0; i < n; i++)
        {
            if (plotlabels[i].Fixed)
            {
                conflicts += fixedPenalty;
            }
            else
            {
                for (int j = 0; j < n; j++)
                {
                    if (i != j)
                    {
                        if (!(plotlabels[j].Fixed))
                        {
                            if (plotlabels[j].Overlaps(plotlabels[i]))
                            {
                                plotlabels[i].Conflicts++;
                                plotlabels[j].Conflicts++;
                                conflicts++;
                            }
                        }
                    }
                }
            }
        }
        return conflicts * rectPenalty;
    }

    private int PointConflicts()
    {
        return CountPointConflicts(null);
    }

    /// <summary>
    /// For every unfixed label, counts each other label, fixed or not, whose box covers its anchor.
    /// The penalty of 8 goes to the covering label's Conflicts, making that label a candidate to
    /// move, and the result is 8 per covering.
    /// </summary>
    private int CountPointConflicts(ArrangeItem[] plotlabels)
    {
        if (plotlabels == null)
        {
            plotlabels = labels;
        }
        int conflicts = 0;
        int n = plotlabels.Length;
        for (int i = 0; i < n; i++)
        {
            if (!(plotlabels[i].Fixed))
            {
                for (int j = 0; j < n; j++)
                {
                    if (i != j)
                    {
                        if (plotlabels[j].CoversAnchorOf(plotlabels[i]))
                        {
                            plotlabels[j].Conflicts += pointPenalty;
                            conflicts++;
                        }
                    }
                }
            }
        }
        return pointPenalty * conflicts;
    }

    private int BoundConflicts()
    {
        return CountBoundConflicts(null);
    }

    /// <summary>
    /// With an empty boundary no check is made. Each unfixed label not wholly inside adds 1,
    /// unweighted.
    /// </summary>
    private int CountBoundConflicts(ArrangeItem[] plotlabels)
    {
        if (plotlabels == null)
        {
            plotlabels = labels;
        }
        int conflicts = 0;
        if (!boundary.IsEmpty)
        {
            int n = plotlabels.Length;
            for (int j = 0; j < n; j++)
            {
                if (!plotlabels[j].Fixed)
                {
                    if (!boundary.Contains(plotlabels[j].Bounds))
                    {
                        plotlabels[j].Conflicts++;
                        conflicts++;
                    }
                }
            }
        }
        return conflicts;
    }

    private int ObstacleConflicts()
    {
        return CountObstacleConflicts(null);
    }

    /// <summary>
    /// Each unfixed label adds 1 per rectangle obstacle it intersects, and null obstacles add
    /// nothing. Point obstacles are not part of this energy, only of the greedy score.
    /// </summary>
    private int CountObstacleConflicts(ArrangeItem[] plotlabels)
    {
        if (plotlabels == null)
        {
            plotlabels = labels;
        }
        int conflicts = 0;
        if (obstacles != null)
        {
            int n = plotlabels.Length;
            int x = obstacles.Length;
            for (int i = 0; i < n; i++)
            {
                if (!plotlabels[i].Fixed)
                {
                    for (int j = 0; j < x; j++)
                    {
                        if (plotlabels[i].Bounds.IntersectsWith(obstacles[j]))
                        {
                            plotlabels[i].Conflicts++;
                            conflicts++;
                        }
                    }
                }
            }
        }
        return conflicts;
    }

    private int UpdateConflicts(ArrangeItem[] plotlabels, int index)
    {
        int conflicts = 0;
        plotlabels[index].Conflicts = 0;
        int n = plotlabels.Length;
        for (int i = 0; i < n; i++)
        {
            if (index != i)
            {
                if (plotlabels[index].CoversAnchorOf(plotlabels[i]))
                {
                    plotlabels[index].Conflicts += 2;
                }
                if (plotlabels[i].Overlaps(plotlabels[index]))
                {
                    plotlabels[index].Conflicts++;
                    plotlabels[i].Conflicts++;
                    conflicts += 2;
                }
            }
        }

        if (!boundary.IsEmpty)
        {
            if (!boundary.Contains(plotlabels[index].Bounds))
            {
                plotlabels[index].Conflicts++;
                conflicts++;
            }
        }
        return conflicts;
    }

    private LabelPosition[] GetCandidatePositions()
    {
        // If no flag other than DataAndOtherLabels is set, every position is a candidate. The order of this list
        // sets which position greedy picks when scores tie.
        if ((relativeLocation & ~ArrangeFlags.DataAndOtherLabels) == 0)
        {
            return new LabelPosition[]
            {
                LabelPosition.MiddleLeft,
                LabelPosition.MiddleRight,
                LabelPosition.LeftOf,
                LabelPosition.RightOf,
                LabelPosition.Above,
                LabelPosition.Below,
                LabelPosition.BottomLeft,
                LabelPosition.BottomRight,
                LabelPosition.Left2,
                LabelPosition.Right2,
                LabelPosition.TopLeft,
                LabelPosition.TopRight,
                LabelPosition.Center2,
                LabelPosition.Overlap,
                LabelPosition.Top2,
                LabelPosition.Bottom2
            };
        }
        // Otherwise each set flag adds its left/top and right/bottom pair in this fixed order, so
        // greedy ties go to the earlier flag's positions.
        ArrayList al = new ArrayList();

        if (((int)relativeLocation & (int)ArrangeFlags.TopCorners) > 0)
        {
            al.Add(LabelPosition.TopLeft);
            al.Add(LabelPosition.TopRight);
        }
        if (((int)relativeLocation & (int)ArrangeFlags.BottomCorners) > 0)
        {
            al.Add(LabelPosition.BottomLeft);
            al.Add(LabelPosition.BottomRight);
        }
        if (((int)relativeLocation & (int)ArrangeFlags.SidesAboveAnchor) > 0)
        {
            al.Add(LabelPosition.Left2);
            al.Add(LabelPosition.Right2);
        }
        if (((int)relativeLocation & (int)ArrangeFlags.Sides) > 0)
        {
            al.Add(LabelPosition.MiddleLeft);
            al.Add(LabelPosition.MiddleRight);
        }
        if (((int)relativeLocation & (int)ArrangeFlags.SidesFar) > 0)
        {
            al.Add(LabelPosition.LeftOf);
            al.Add(LabelPosition.RightOf);
        }
        if (((int)relativeLocation & (int)ArrangeFlags.AboveBelow) > 0)
        {
            al.Add(LabelPosition.Above);
            al.Add(LabelPosition.Below);
        }
        if (((int)relativeLocation & (int)ArrangeFlags.OnAnchor) > 0)
        {
            al.Add(LabelPosition.Center2);
            al.Add(LabelPosition.Overlap);
        }
        if (((int)relativeLocation & (int)ArrangeFlags.AboveBelowFromAnchor) > 0)
        {
            al.Add(LabelPosition.Top2);
            al.Add(LabelPosition.Bottom2);
        }
        LabelPosition[] plc = new LabelPosition[al.Count];
        al.CopyTo(plc);
        return plc;
    }

    /// <summary>
    /// Copies every label into a new item carrying anchor, size, position, conflicts, tag, name and
    /// hidden, so a rejected move leaves labels untouched. Each copy with conflicts then gets a
    /// random candidate position.
    /// </summary>
    private int AnnealStep(double temperature, ref int totalenergy, bool calcTemperature)
    {
        int n = labels.Length;
        ArrangeItem[] tmp = new ArrangeItem[n];
        for (int i = 0; i < n; i++)
        {
            tmp[i] = new ArrangeItem(labels[i].Anchor, labels[i].Size, boundPenalty);
            tmp[i].Position = labels[i].Position;
            tmp[i].Conflicts = labels[i].Conflicts;
            tmp[i].Tag = labels[i].Tag;
            tmp[i].name = labels[i].name;
            tmp[i].hidden = labels[i].hidden;
        }

        for (int i = 0; i < n; i++)
        {
            if (tmp[i].Conflicts > 0)
            {
                tmp[i].Position = locations[random.Next(locations.Length)];
            }
        }

        // Counts are cleared so that ComputeEnergy rebuilds them for the new layout; those fresh
        // counts decide which labels move on the next step.
        for (int i = 0; i < n; i++)
        {
            tmp[i].Conflicts = 0;
        }

        int newenergy = ComputeEnergy(tmp);
        int diff;

        // Equal energy is accepted too, so the search can drift across flat stretches.
        if (newenergy <= totalenergy)
        {
            labels = tmp;
            lastAccepted = true;
        }
        else
        {
            // A worse layout is accepted with probability exp(-rise / temperature), or one third
            // while the temperature is 0 during warm-up; a rise of 6 at temperature 5.46 gives
            // about 0.33. Before an uphill move is taken, the current state is saved as best if it
            // beats the best so far.
            double delta = temperature == 0 ? 0.333333 : Math.Exp(-(newenergy - totalenergy) / temperature);

            if (random.NextDouble() < delta)
            {
                if (bestLabels == null || totalenergy < bestEnergy)
                {
                    bestLabels = labels;
                    bestEnergy = totalenergy;
                }
                labels = tmp;
                lastAccepted = true;
            }
            else
            {
                lastAccepted = false;
            }
        }

        // The rise is returned whether or not the move was taken, but totalenergy changes only
        // when it was; Anneal relies on this to gather warm-up rises.
        diff = newenergy - totalenergy;

        if (lastAccepted)
        {
            totalenergy = newenergy;
        }
        return diff;
    }

    /// <summary>
    /// Runs up to maxIterations steps in two phases and returns the iteration index at which it
    /// stopped.
    /// </summary>
    private int Anneal()
    {
        ArrayList deltas = new ArrayList();
        double temperature = 0;
        int unchangedCount = 0;
        int iteration;
        bestEnergy = Int32.MaxValue;
        int energy = TotalEnergy;
        locations = GetCandidatePositions();
        long startTicks = DateTime.Now.Ticks;

        for (iteration = 0; iteration < maxIterations; iteration++)
        {
            // Warm-up: the first 50 steps run at temperature 0 and record every positive energy
            // rise. At iteration 10, cycleTime is set to the ticks elapsed so far divided by 10.
            if (iteration < 50)
            {
                int d = AnnealStep(temperature, ref energy, false);
                if (d > 0)
                {
                    deltas.Add(d);
                }
                if (iteration == 10)
                {
                    cycleTime = (DateTime.Now.Ticks - startTicks) / 10;
                }
            }
            else
            {
                // At the first step after warm-up the temperature becomes the mean recorded rise
                // divided by ln 3. An average uphill move therefore starts out accepted with
                // probability exp(-ln 3) = 1/3, matching the warm-up rate; rises of 4 and 8 give
                // mean 6 and a temperature of about 5.46.
                if (temperature == 0)
                {
                    foreach (int d in deltas)
                    {
                        temperature += d;
                    }
                    temperature /= (deltas.Count * Math.Log(3));
                }
                AnnealStep(temperature, ref energy, true);
                // After warm-up the search stops once maxUnchanged (10) steps in a row are
                // rejected; any acceptance resets that run.
                if (lastAccepted)
                {
                    unchangedCount = 0;
                }
                else
                {
                    unchangedCount++;
                    if (unchangedCount >= maxUnchanged)
                    {
                        break;
                    }
                }
                // Geometric cooling: each step multiplies the temperature by 0.9, so after 20
                // steps it is about 12% of its starting value.
                temperature *= 0.9;
            }
            // A layout with no conflicts ends the search at once, in either phase.
            if (energy == 0)
            {
                break;
            }
        }
        // bestEnergy stays Int32.MaxValue when no uphill move was ever accepted, so the current
        // layout is kept in that case.
        if (energy > bestEnergy)
        {
            labels = bestLabels;
        }
        return iteration;
    }

    /// <summary>
    /// Sorts labels in place by ArrangeItem's own ordering, then places them one at a time. Each
    /// label is scored only against those before it in that order, so earlier labels get first
    /// choice.
    /// </summary>
    private void ArrangeGreedy()
    {
        locations = GetCandidatePositions();
        int numLocations = locations.Length;
        System.Array.Sort(labels);
        for (int i = 0; i < labels.Length; i++)
        {
            int best = int.MaxValue;
            int bestpos = 0;
            for (int j = 0; j < numLocations; j++)
            {
                labels[i].Position = locations[j];
                int conflicts = CountPlacementConflicts(labels, i);
                // Strict less-than keeps the earliest candidate on ties; a score of 0 does not end
                // the loop early.
                if (conflicts < best)
                {
                    best = conflicts;
                    bestpos = j;
                }
            }
            // The loop leaves Position at the last candidate tried, so the winner is set again
            // here.
            labels[i].Position = locations[bestpos];
            // Fixed labels are afterwards skipped as overlap partners by later labels and by the
            // energy counts.
            if (best != 0)
            {
                // A fixed label keeps its candidate with the fewest conflicts.
                labels[i].Fixed = true;
            }
        }
    }

    /// <summary>
    /// Scores label l against earlier labels only. Covering the anchor of any earlier label costs
    /// pointPenalty (8), and overlapping an earlier unfixed label costs rectPenalty (2). Leaving
    /// the boundary, meeting an obstacle rectangle or containing a point obstacle each cost 1.
    /// Overlapping one earlier label while poking out of the boundary scores 2 + 1 = 3.
    /// </summary>
    private int CountPlacementConflicts(ArrangeItem[] plotlabels, int l)
    {
        int conflicts = 0;
        ArrangeItem ll = plotlabels[l];
        for (int i = 0; i < l; i++)
        {
            if (ll.CoversAnchorOf(plotlabels[i]))
            {
                conflicts += pointPenalty;
            }
            if (!(plotlabels[i].Fixed))
            {
                if (ll.Overlaps(plotlabels[i]))
                {
                    conflicts += rectPenalty;
                }
            }
        }

        if (!boundary.IsEmpty)
        {
            if (!boundary.Contains(ll.Bounds))
            {
                conflicts++;
            }
        }
        if (obstacles != null)
        {
            int x = obstacles.Length;
            for (int i = 0; i < x; i++)
            {
                if (ll.Bounds.IntersectsWith(obstacles[i]))
                {
                    conflicts++;
                }
            }
        }
        if (pointObstacles != null)
        {
            int p = pointObstacles.Length;
            for (int i = 0; i < p; i++)
            {
                if (ll.Bounds.Contains(pointObstacles[i]))
                {
                    conflicts++;
                }
            }
        }
        return conflicts;
    }

    /// <summary>
    /// Any other ArrangeMode value leaves the labels as they are.
    /// </summary>
    public void Run()
    {
        switch (algorithm)
        {
            case ArrangeMode.Greedy:
                ArrangeGreedy();
                break;
            case ArrangeMode.Annealing:
                Anneal();
                break;
        }
    }

    /// <summary>
    /// Each count here runs again and adds to the labels' Conflicts, as TotalEnergy does.
    /// </summary>
    public string[] Diagnostics()
    {
        return new string[]{String.Format("Total energy = {0}", TotalEnergy),
            String.Format("Rect conflicts = {0}", RectConflicts()),
            String.Format("Point conflicts= {0}", PointConflicts()),
            String.Format("Bound conflicts = {0}", BoundConflicts()),
            String.Format("Last Iteration = {0}", lastAccepted),
            String.Format("Cycle time = {0}", cycleTime)};
    }

    /// <summary>
    /// Uses an unseeded Random, so each call gives a different set, with anchors in [Left, Right)
    /// by [Top, Bottom) of area. The 10 matches the default of the boundPenalty field, which
    /// AnnealStep passes in the same place.
    /// </summary>
    public static ArrangeItem[] CreateRandomLabels(int count, System.Drawing.Rectangle area, System.Drawing.Size size)
    {
        System.Random rand = new System.Random();
        ArrangeItem[] lp = new ArrangeItem[count];
        for (int i = 0; i < count; i++)
        {
            System.Drawing.Point p = new System.Drawing.Point(rand.Next(area.Left, area.Right), rand.Next(area.Top, area.Bottom));
            lp[i] = new ArrangeItem(p, size, 10);
        }
        return lp;
    }
}
