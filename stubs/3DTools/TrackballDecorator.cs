// Stand-in for the outside library 3DTools (not available), written from its callers.
// TrackballDecorator wraps a Viewport3D: a left-button drag turns the camera of the Viewport3D
// around the scene's origin, and the mouse wheel moves the camera nearer or farther.
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace _3DTools
{
    public class TrackballDecorator : Decorator
    {
        private readonly Transform3DGroup _transform = new Transform3DGroup();
        private readonly AxisAngleRotation3D _rotation = new AxisAngleRotation3D();
        private readonly ScaleTransform3D _scale = new ScaleTransform3D();
        private Point _previous;

        public TrackballDecorator()
        {
            _transform.Children.Add(_scale);
            _transform.Children.Add(new RotateTransform3D(_rotation));
        }

        // A transparent fill, so that the empty parts of the viewport still take the mouse.
        protected override void OnRender(DrawingContext dc)
        {
            dc.DrawRectangle(Brushes.Transparent, null, new Rect(RenderSize));
        }

        private Viewport3D Viewport { get { return Child as Viewport3D; } }

        // The camera gets the decorator's transform in front of its own one.
        private void Attach()
        {
            var camera = Viewport == null ? null : Viewport.Camera;
            if (camera == null || camera.IsFrozen) return;
            if (camera.Transform == _transform) return;
            var group = camera.Transform as Transform3DGroup;
            if (group != null && group.Children.Contains(_transform)) return;
            var combined = new Transform3DGroup();
            combined.Children.Add(_transform);
            if (camera.Transform != null && camera.Transform != Transform3D.Identity)
                combined.Children.Add(camera.Transform);
            camera.Transform = combined;
        }

        protected override void OnMouseDown(MouseButtonEventArgs e)
        {
            base.OnMouseDown(e);
            _previous = e.GetPosition(this);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            Point current = e.GetPosition(this);
            if (e.LeftButton == MouseButtonState.Pressed && ActualWidth > 0 && ActualHeight > 0)
            {
                Attach();
                Vector3D from = OnSphere(_previous), to = OnSphere(current);
                Vector3D axis = Vector3D.CrossProduct(from, to);
                double angle = Vector3D.AngleBetween(from, to);
                if (axis.Length > 0 && angle > 0)
                {
                    // The camera turns the opposite way, so the scene seems to follow the mouse.
                    var delta = new Quaternion(axis, -angle);
                    var q = new Quaternion(_rotation.Axis, _rotation.Angle) * delta;
                    _rotation.Axis = q.Axis;
                    _rotation.Angle = q.Angle;
                }
            }
            _previous = current;
        }

        protected override void OnMouseWheel(MouseWheelEventArgs e)
        {
            base.OnMouseWheel(e);
            Attach();
            // One notch (120) brings the camera 10% nearer to, or farther from, the origin.
            double factor = Math.Pow(0.9, e.Delta / 120.0);
            _scale.ScaleX *= factor;
            _scale.ScaleY *= factor;
            _scale.ScaleZ *= factor;
        }

        // Maps a point of the decorator onto a unit sphere facing the viewer.
        private Vector3D OnSphere(Point p)
        {
            double x = p.X / (ActualWidth / 2) - 1;
            double y = 1 - p.Y / (ActualHeight / 2);
            double z2 = 1 - x * x - y * y;
            return new Vector3D(x, y, z2 > 0 ? Math.Sqrt(z2) : 0);
        }
    }
}
