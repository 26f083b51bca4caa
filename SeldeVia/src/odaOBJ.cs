/*
 * Sets up the Teigha runtime once per process and holds the database the other wrapper classes
 * work on. odaOBJ is a lazily created singleton: the first read of Instance activates the runtime,
 * creates the Services object, loads the plot-settings module and sets the plot style search path.
 * Database starts null and has to be assigned from outside before the wrappers use it. Dispose
 * releases the database before the services. LayoutPaper draws a layout's paper and border as
 * polygons and outlines its margins with dashes.
 */
using System;

using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

using System.IO;


namespace SeldeVia
{
    public class odaOBJ
    {
        /// <summary>
        /// Created by the first read of Instance and reused for every later read.
        /// </summary>
        static odaOBJ instance = null;
        public Services tdSrv;
        /// <summary>
        /// Shared by Layers, ModelSpace, SelectionSet and Viewport through Instance.
        /// </summary>
        public Database Database = null;

        /// <summary>
        /// The private constructor means instances come only from Instance.
        /// </summary>
        odaOBJ()
        {

        }

        static LayoutPaper lp;

        public static odaOBJ Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new odaOBJ();
                    // Initialize runs right after construction, before the instance is handed out.
                    instance.Initialize();
                }
                return instance;
            }
        }
        // Root initialization

        void Initialize()
        {
            // Activation comes first, before Services is created; Services is released last in
            // Dispose.
            Teigha.Runtime.Services.odActivate(ActivationData.userInfo, ActivationData.userSignature);

            tdSrv = new Services();

            // Loads the plot-settings validator module and points DDPLOTSTYLEPATHS at the
            // executable's folder, so plot style files are looked for beside the program.
            SystemObjects.DynamicLinker.LoadApp("PlotSettingsValidator", false, false);
            Environment.SetEnvironmentVariable("DDPLOTSTYLEPATHS", Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName));


        }

        /// <summary>
        /// The database is disposed before the services that back it, and each field is set to null
        /// so a second call does nothing.
        /// </summary>
        public void Dispose()
        {
            if (Database != null)
            {
                Database.Dispose(); Database = null;
            }

            if (tdSrv != null)
            {
                tdSrv.Dispose(); tdSrv = null;
            }

        }

    }

    /// <summary>
    /// Overrides layout paper drawing: paper and border are drawn as plain polygons through the
    /// supplied points, and the margins as dashed lines.
    /// </summary>
    internal class LayoutPaper : LayoutPaperPE
    {

        public LayoutPaper() : base()
        {
        }

        public override bool DrawPaper(Layout layout, WorldDraw worldDraw, Point3dCollection points)
        {
            worldDraw.Geometry.Polygon(points);
            return true;
        }

        public override bool DrawBorder(Layout layout, WorldDraw worldDraw, Point3dCollection points)
        {
            worldDraw.Geometry.Polygon(points);
            return true;
        }

        public override bool DrawMargins(Layout layout, WorldDraw worldDraw, Point3dCollection points)
        {
            // The points give the margin rectangle corner by corner; a zero-length first or second
            // edge means there are no margins.
            if (points[0] == points[1] || points[1] == points[2])
            {
                //We have no margins. Do not draw them
                return true;
            }
            int iCountOfPatterns = 15;
            WorldGeometry wg = worldDraw.Geometry;
            Point3dCollection pt3dCollLeft = new Point3dCollection();
            Point3dCollection pt3dCollRigth = new Point3dCollection();
            // The first edge is split into 2*15+1 = 31 equal steps so dashes and gaps alternate,
            // starting and ending with a dash; an edge of 310 units gives a 10-unit step.
            Vector3d v3dStepForPattern = (points[1] - points[0]) / (iCountOfPatterns * 2 + 1);//Step the pattern
            // Each collection holds a dash's start and end: the left one walks from points[0]
            // along the first edge, and the right one walks back from points[2] along the opposite
            // edge.
            pt3dCollLeft.Add(points[0]);//left bottom point of margins area
            pt3dCollRigth.Add(points[2]);//right top point of margins area
            pt3dCollLeft.Add(points[0]);
            pt3dCollRigth.Add(points[2]);


            // One Polyline object is reused, with its Points reassigned before each draw.
            Teigha.GraphicsInterface.Polyline pPolyline = new Teigha.GraphicsInterface.Polyline(pt3dCollLeft, new Vector3d(), new IntPtr(0));
            for (int i = 0; i <= iCountOfPatterns; i++)
            {
                pt3dCollLeft[1] = pt3dCollLeft[0] + v3dStepForPattern;
                pPolyline.Points = pt3dCollLeft;
                wg.Polyline(pPolyline);

                pt3dCollLeft[0] = pt3dCollLeft[1] + v3dStepForPattern;

                pt3dCollRigth[1] = pt3dCollRigth[0] - v3dStepForPattern;
                pPolyline.Points = pt3dCollRigth;
                wg.Polyline(pPolyline);
                pt3dCollRigth[0] = pt3dCollRigth[1] - v3dStepForPattern;

            }

            //Let's determine an algorithm for the second direction.
            Vector3d v3d2Dir = points[2] - points[1];
            // The second edge reuses the first step length to choose n so that 2n+1 steps roughly
            // fill it, then the step is recomputed to fit exactly. A step of 10 on an edge of 200
            // gives n = (20 - 1) / 2 = 9 after truncation, so 19 steps of about 10.53.
            iCountOfPatterns = (int)((v3d2Dir.Length / v3dStepForPattern.Length - 1) / 2);
            v3dStepForPattern = (points[2] - points[1]) / (iCountOfPatterns * 2 + 1);//Step the pattern
            // Dashes now start at points[1] and, from the opposite side, at points[3].
            pt3dCollLeft[0] = points[1];//left bottom point of margins area
            pt3dCollRigth[0] = points[3];//right top point of margins area

            for (int i = 0; i <= iCountOfPatterns; i++)
            {
                pt3dCollLeft[1] = pt3dCollLeft[0] + v3dStepForPattern;
                pPolyline.Points = pt3dCollLeft;
                wg.Polyline(pPolyline);

                pt3dCollLeft[0] = pt3dCollLeft[1] + v3dStepForPattern;

                pt3dCollRigth[1] = pt3dCollRigth[0] - v3dStepForPattern;
                pPolyline.Points = pt3dCollRigth;
                wg.Polyline(pPolyline);
                pt3dCollRigth[0] = pt3dCollRigth[1] - v3dStepForPattern;

            }
            return true;
        }

    }



}
