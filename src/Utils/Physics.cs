/*
 * Moves one game object over static collision geometry: horizontal motion with wall blocking, and
 * vertical motion with jumping, gravity and stepping onto ground up to 0.7 units higher.
 * MoveForward and Strafe move the object at once, using blocked flags from earlier updates, and
 * record which way it moved. Update then advances the jump clock, resolves vertical motion and,
 * when asked, recasts rays only for the directions just used. Every ray query goes through the
 * static HitMesh shared by all instances, or, for downward casts, a flat ground height set with
 * SetGroundAt.
 */
using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Bash.GameObjects;
using Microsoft.Xna.Framework.Graphics;

namespace Bash.Utils
{
    public class Physics
    {
        /// <summary>
        /// Both the origin offset for every ray cast from the object and the largest ground rise it
        /// can step onto; casting from 0.7 above the feet keeps obstacles lower than that from
        /// counting as walls.
        /// </summary>
        public Vector3 m_MaxOffsetToStepUpAHeightenedPieceOfGround = new Vector3(0, 0.7f, 0);

        private const float GRAVITY = -9.81f;
        /// <summary>
        /// A horizontal ray that hits closer than this marks that direction as blocked.
        /// </summary>
        private const float MAX_HIT_DISTANCE = 1.25f;

        private GameObject m_Object;

        /// <summary>
        /// Static, so one setting affects every instance: when non-null, downward queries use this
        /// flat height instead of casting at HitMesh.
        /// </summary>
        private static float? m_GroundAt = null;
        /// <summary>
        /// Must be assigned before any query that takes no explicit mesh, since those read its
        /// Model and World.
        /// </summary>
        public static GameObject HitMesh;

        private bool m_Jumping;

        // can we move?
        private bool m_IsMovingForward = false;
        private bool m_IsMovingBackward = false;
        private bool m_IsMovingLeft = false;
        private bool m_IsMovingRight = false;

        // are we blocked?
        private bool m_IsBlockedForward = false;
        private bool m_IsBlockedBackward = false;
        private bool m_IsBlockedLeft = false;
        private bool m_IsBlockedRight = false;

        private float m_YPosWhenJumped;
        private float m_ElapsedTime = 0.0f;
        private bool m_DoPhysics = false;
        private float m_JumpStrength;
        /// <summary>
        /// Jumps since the last landing; TickVertically resets it to zero when ground is found.
        /// </summary>
        private byte m_TimesJumped = 0;
        private bool m_DisabledVertically = false;

        public static bool DisableDoubleJumping = false;

        public Physics(GameObject obj)
        {
            m_Object = obj;
        }

        public void Update(GameTime gameTime, bool doCollision)
        {
            // Dividing milliseconds by 500 makes the jump clock run at twice real time: a 16 ms
            // frame adds 0.032.
            m_ElapsedTime += gameTime.ElapsedGameTime.Milliseconds / 500.0f;
            TickVertically();
            // Vertical motion is resolved on every update, but blocked flags are only refreshed
            // when doCollision is true; otherwise they keep their last values.
            if (doCollision)
            {
                TickHorizontally();
            }
        }

        public void Strafe(float strafeAmount)
        {
            // Only a nonzero amount records a side for the next TickHorizontally to test; the
            // blocked flags read below were set on an earlier Update.
            if (strafeAmount > 0)
            {
                m_IsMovingRight = true;
            }
            else if (strafeAmount < 0)
            {
                m_IsMovingLeft = true;
            }

            if (m_IsBlockedLeft && strafeAmount < 0 ||
                m_IsBlockedRight && strafeAmount > 0)
            {
                strafeAmount = 0;
            }

            // Direction crossed with Up gives the right-hand vector: Forward (0,0,-1) yields
            // (1,0,0), so positive amounts strafe right.
            Vector3 direction = Vector3.Cross(m_Object.Direction, Vector3.Up);
            direction.Normalize();

            m_Object.Position += (direction * strafeAmount);
        }

        public void MoveForward(float speed)
        {
            if (speed > 0)
            {
                m_IsMovingForward = true;
            }
            else if (speed < 0)
            {
                m_IsMovingBackward = true;
            }

            // A blocked direction zeroes the move, while moving the opposite way is still allowed.
            if (m_IsBlockedForward && speed > 0 ||
                m_IsBlockedBackward && speed < 0)
            {
                speed = 0;
            }

            m_Object.Position += (m_Object.Direction * speed);
        }

        public void CalcDirection()
        {
            // Rotation.Y is yaw, X pitch and Z roll; rotating Vector3.Forward by them gives the
            // facing that MoveForward and the rays use.
            m_Object.Direction = Vector3.Transform(Vector3.Forward,
                Matrix.CreateFromYawPitchRoll(m_Object.Rotation.Y, m_Object.Rotation.X, m_Object.Rotation.Z));
            m_Object.Direction.Normalize();
        }

        public bool Jump(float jumpStrength)
        {
            // With DisableDoubleJumping set, every call restarts the arc from the current height
            // and returns true, with no count check.
            if (DisableDoubleJumping)
            {
                m_Jumping = true;
                m_YPosWhenJumped = m_Object.Position.Y;
                m_ElapsedTime = 0.0f;
                m_JumpStrength = jumpStrength;
                m_DoPhysics = true;
                m_TimesJumped += 1;
                return true;
            }

            // A first jump is allowed whenever the count is zero, including after walking off a
            // ledge, since the count resets only on ground; a second only while still rising from
            // the first.
            if (m_TimesJumped == 0 || (m_TimesJumped == 1 && m_Jumping == true))
            {
                m_Jumping = true;
                m_YPosWhenJumped = m_Object.Position.Y;
                m_ElapsedTime = 0.0f;
                m_JumpStrength = jumpStrength;
                m_DoPhysics = true;
                m_TimesJumped += 1;
                return true;
            }
            return false;
        }

        public bool IsJumping()
        {
            return m_Jumping;
        }

        public bool IsFalling()
        {
            // Airborne but not rising: either past a jump's peak or dropping from an edge without
            // jumping.
            return m_DoPhysics && !m_Jumping;
        }

        private void TickHorizontally()
        {
            // calculate physics in forward or backward direction...
            if (m_IsMovingForward)
            {
                // A direction's ray is cast only if the object moved that way since the last tick,
                // and the intent flag is then cleared, so a blocked flag stays until the object
                // tries that way again.
                m_IsBlockedForward = GetBlockedStatus(m_Object.Direction,MAX_HIT_DISTANCE);
                m_IsMovingForward = false;
            }
            if (m_IsMovingBackward)
            {
                m_IsBlockedBackward = GetBlockedStatus(-m_Object.Direction,MAX_HIT_DISTANCE);
                m_IsMovingBackward = false;
            }

            // calculate physics in left or right strafing direction...
            Vector3 leftOrRight = Vector3.Cross(m_Object.Direction, Vector3.Up);
            leftOrRight.Normalize();
            // leftOrRight points right, so its negation tests the left side.
            if (m_IsMovingLeft)
            {
                m_IsBlockedLeft = GetBlockedStatus(-leftOrRight, MAX_HIT_DISTANCE);
                m_IsMovingLeft = false;
            }
            if (m_IsMovingRight)
            {
                m_IsBlockedRight = GetBlockedStatus(leftOrRight, MAX_HIT_DISTANCE);
                m_IsMovingRight = false;
            }
        }

        private bool GetBlockedStatus(Vector3 direction, float maxDistance)
        {
            bool hit;
            Vector3 normal;
            float? distanceToCollision;
            // Uses the overload that also returns the hit triangle's normal, needed for the
            // redirect below.
            GetDirectionalDistanceBetweenPositionAndObject(m_Object.Position + m_MaxOffsetToStepUpAHeightenedPieceOfGround,
                direction, out distanceToCollision, out hit, out normal);

            if (hit && distanceToCollision < maxDistance)
            {
                direction = Vector3.Cross(normal, direction);
                // When the Y part of the normal-cross-direction vector is under 20 in magnitude
                // the direction is simply blocked; otherwise the facing is turned to the negated
                // cross of the normal with it, and the object is nudged 0.05 along that before
                // reporting blocked.
                if (Math.Abs(direction.Y) < 20)
                {
                    return true;
                }
                m_Object.Direction =-Vector3.Cross(normal, direction);
                m_Object.Direction.Normalize();
                m_Object.Position += m_Object.Direction * 0.05f;
                return true;
            }

            return false;
        }

        private void DoPhysics()
        {
            float yPos = m_Object.Position.Y;
            // Height is start height plus strength times time plus half gravity times time
            // squared: with strength 5 at t = 0.5 the object is 2.5 - 1.226 = 1.274 above the
            // start. With zero strength it just falls.
            m_Object.Position.Y = m_YPosWhenJumped + (m_JumpStrength * m_ElapsedTime) +
                (0.5f * GRAVITY * m_ElapsedTime * m_ElapsedTime);
            // Rising is judged against the previous height, so m_Jumping turns false at the peak,
            // t = strength / 9.81, about 0.51 for strength 5.
            m_Jumping = yPos < m_Object.Position.Y;
        }

        private void TickVertically()
        {
            if (m_DisabledVertically == true)
            {
                return;
            }

            if (m_DoPhysics)
            {
                DoPhysics();
            }

            bool hit;
            float? distanceToCollision;
            // The hit distance is measured from 0.7 above the feet.
            GetDirectionalDistanceBetweenPositionAndObject(m_Object.Position + m_MaxOffsetToStepUpAHeightenedPieceOfGround,
                Vector3.Down, out distanceToCollision, out hit);

            // is there ground within max range,...?
            if (!hit || !distanceToCollision.HasValue || distanceToCollision > m_MaxOffsetToStepUpAHeightenedPieceOfGround.Y)
            {
                // Ground below the feet or none at all means the object is airborne, so DoPhysics
                // runs from the next update.
                m_DoPhysics = true;
                return;
            }

            // While rising, ground in range is ignored; otherwise the object snaps to it. A hit at
            // 0.5 means ground 0.2 above the feet, so Y rises by 0.19999, which is how steps are
            // climbed.
            if (!m_Jumping)
                {
                    // add a very small offset just to fix some sticky collisions issues...
                    m_Object.Position.Y += (m_MaxOffsetToStepUpAHeightenedPieceOfGround.Y - (distanceToCollision + 0.00001f).Value);
                    m_DoPhysics = false;

                    // Landing restarts the jump bookkeeping at the new height, so the next fall or
                    // jump arcs from here and two jumps are available again.
                    m_YPosWhenJumped = m_Object.Position.Y;
                    m_ElapsedTime = 0.0f;
                    m_JumpStrength = 0.0f;
                    m_TimesJumped = 0;
                }
        }

        public void Reset(Vector3 position)
        {
            // Clears airborne state; if there is no ground under the new position, the next
            // TickVertically turns physics back on.
            m_DoPhysics = false;
            m_Jumping = false;
            m_JumpStrength = 0.0f;
            m_YPosWhenJumped = position.Y;
            m_Object.Position = position;
            m_ElapsedTime = 0.0f;
            m_TimesJumped = 0;
        }

        public static void GetDirectionalDistanceBetweenPositionAndObject(Vector3 position, Vector3 direction,
            out float? distance, out bool collision)
        {
            // Special case for jumping / falling on sky
            if (m_GroundAt != null && direction == Vector3.Down)
            {
                // Only an exact match with Vector3.Down takes this path; any other direction is
                // ray-cast. The distance is height above the flat ground and is negative below it.
                collision = true;
                distance = position.Y - m_GroundAt;
                return;
            }

            Ray ray = new Ray(position, direction);
            // This overload discards the hit triangle's corners.
            Vector3[] emptyNormal = new Vector3[3];
            distance = RayIntersectsModel(ray, HitMesh.Model, HitMesh.World, out collision, out emptyNormal[0], out emptyNormal[1], out emptyNormal[2]);
            if (distance == null)
            {
                // A ray that enters a mesh bounding box but misses every triangle reports no
                // collision.
                collision = false;
            }
        }

        public static void GetDirectionalDistanceBetweenPositionAndObject(Vector3 position, Vector3 direction, GameObject hitMesh,
            out float? distance, out bool collision)
        {
            // Special case for jumping / falling on sky
            if (m_GroundAt != null && direction == Vector3.Down)
            {
                collision = true;
                distance = position.Y - m_GroundAt;
                return;
            }

            Ray ray = new Ray(position, direction);
            Vector3[] emptyNormal = new Vector3[3];
            // Same as the overload above, but tests the given mesh instead of the static HitMesh.
            distance = RayIntersectsModel(ray, hitMesh.Model, hitMesh.World, out collision, out emptyNormal[0], out emptyNormal[1], out emptyNormal[2]);
            if (distance == null)
            {
                collision = false;
            }
        }

        private static void GetDirectionalDistanceBetweenPositionAndObject(Vector3 position, Vector3 direction,
            out float? distance, out bool collision, out Vector3 normal)
        {
            // Special case for jumping / falling on sky
            if (m_GroundAt != null && direction == Vector3.Down)
            {
                collision = true;
                distance = position.Y - m_GroundAt;
                normal = Vector3.Zero;
                return;
            }

            Ray ray = new Ray(position, direction);
            Vector3[] collisionTriangle = new Vector3[3];
            distance = RayIntersectsModel(ray, HitMesh.Model, HitMesh.World, out collision,
                out collisionTriangle[0], out collisionTriangle[1], out collisionTriangle[2]);
            if (distance == null)
            {
                collision = false;
            }
            // The normal is the unnormalised cross of two triangle edges; with no hit all corners
            // are zero, so it is the zero vector.
            Vector3 U = collisionTriangle[1] - collisionTriangle[0];
            Vector3 V = collisionTriangle[2] - collisionTriangle[0];
            normal = Vector3.Cross(U, V);
        }

        private static float? RayIntersectsModel(Ray ray, Model model, Matrix modelTransform,
            out bool insideBoundingSphere, out Vector3 vertex1, out Vector3 vertex2, out Vector3 vertex3)
        {
            // хак. очистить переменные для последующего использования.. < грязный хак
            vertex1 = vertex2 = vertex3 = Vector3.Zero;
            // The ray is moved into model space so stored vertices need no transform; the affine
            // mapping keeps the returned parameter valid along the original world ray.
            Matrix inverseTransform = Matrix.Invert(modelTransform);
            ray.Position = Vector3.Transform(ray.Position, inverseTransform);
            ray.Direction = Vector3.TransformNormal(ray.Direction, inverseTransform);

            float? closestIntersection = null;
            insideBoundingSphere = false;
            foreach (ModelMesh mesh in model.Meshes)
            {
                // Each mesh Tag must be a dictionary holding a BoundingBox and a flat Vertices
                // array read three at a time as triangles; meshes without a tag are skipped.
                var tag = (Dictionary<string, object>)mesh.Tag;
                if (tag == null)
                    continue;
                var boundingBox = (BoundingBox) tag["BoundingBox"];
                if (boundingBox.Intersects(ray) != null)
                {
                    // Set as soon as any mesh box is hit, even if no triangle is; this becomes the
                    // collision flag callers receive.
                    insideBoundingSphere = true;
                    var vertices = (Vector3[])tag["Vertices"];
                    for (int i = 0; i < vertices.Length; i += 3)
                    {
                        float? intersection;
                        RayIntersectsTriangle(ref ray,
                                              ref vertices[i],
                                              ref vertices[i + 1],
                                              ref vertices[i + 2],
                                              out intersection);
                        if (intersection != null &&
                            (closestIntersection == null || intersection < closestIntersection))
                        {
                            closestIntersection = intersection;
                            // The nearest triangle's corners are taken back to world space for the
                            // caller's normal.
                            Vector3.Transform(ref vertices[i], ref modelTransform, out vertex1);
                            Vector3.Transform(ref vertices[i+1], ref modelTransform, out vertex2);
                            Vector3.Transform(ref vertices[i+2], ref modelTransform, out vertex3);
                        }
                    }
                }
            }
            if (!insideBoundingSphere)
            {
                insideBoundingSphere = false;
                return null;
            }

            return closestIntersection;
        }

        private static void RayIntersectsTriangle
            (ref Ray ray, ref Vector3 vertex1, ref Vector3 vertex2, ref Vector3 vertex3, out float? result)
        {
            Vector3 edge1, edge2;
            Vector3.Subtract(ref vertex2, ref vertex1, out edge1);
            Vector3.Subtract(ref vertex3, ref vertex1, out edge2);
            Vector3 directionCrossEdge2;
            Vector3.Cross(ref ray.Direction, ref edge2, out directionCrossEdge2);
            float determinant;
            Vector3.Dot(ref edge1, ref directionCrossEdge2, out determinant);
            // A near-zero determinant means the ray runs parallel to the triangle plane. No sign
            // test is made, so triangles are hit from either side.
            if (determinant > -float.Epsilon && determinant < float.Epsilon)
            {
                result = null;
                return;
            }
            float inverseDeterminant = 1.0f / determinant;
            Vector3 distanceVector;
            Vector3.Subtract(ref ray.Position, ref vertex1, out distanceVector);
            float triangleU;
            Vector3.Dot(ref distanceVector, ref directionCrossEdge2, out triangleU);
            // U and V are barycentric weights; the hit lies inside only if both are non-negative
            // and their sum is at most 1.
            triangleU *= inverseDeterminant;
            if (triangleU < 0 || triangleU > 1)
            {
                result = null;
                return;
            }
            Vector3 distanceCrossEdge1;
            Vector3.Cross(ref distanceVector, ref edge1, out distanceCrossEdge1);
            float triangleV;
            Vector3.Dot(ref ray.Direction, ref distanceCrossEdge1, out triangleV);
            triangleV *= inverseDeterminant;
            if (triangleV < 0 || triangleU + triangleV > 1)
            {
                result = null;
                return;
            }
            float rayDistance;
            Vector3.Dot(ref edge2, ref distanceCrossEdge1, out rayDistance);
            rayDistance *= inverseDeterminant;
            // A negative distance means the triangle is behind the ray origin.
            if (rayDistance < 0)
            {
                result = null;
                return;
            }

            result = rayDistance;
        }

        public static void SetGroundAt(float? yPos)
        {
            // Passing null returns downward queries to casting against HitMesh.
            m_GroundAt = yPos;
        }

        public void DisableVertically()
        {
            // Afterwards TickVertically returns at once on every Update: no gravity, landing or
            // step snapping.
            m_DisabledVertically = true;
        }
    }
}
