/*
 * Draws a model through a ModelAnimator, choosing each effect's shader technique for a shadow map
 * pass, a brief hit flash or the object's own technique, and in Update can move the audio emitter
 * to a named bone. Load creates the animator, so it must run before Draw and Dispose, which use
 * it. Setting GotHit starts a timer that Update advances and clears after 80 milliseconds.
 */
using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Content;

using Xclna.Xna.Animation;

using Bash.CameraNS;
using Bash.Utils;

namespace Bash.GameObjects
{
    /// <summary>
    /// class for complete game objects which are animated
    /// </summary>
    public class AnimatedGameObject : GameObject, IDisposable
    {
        #region Variablen
        /// <summary>
        /// Created in Load and null before it; Draw, DisableAnimation, EnableAnimation and Dispose
        /// all go through it.
        /// </summary>
        public ModelAnimator Animator;
        protected BonePoseCollector m_BonePoseCollector;
        private bool m_Skinned;
        /// <summary>
        /// While true, normal passes use the HitAnimation technique; m_ShowingHitTime counts
        /// seconds since the flag was last set.
        /// </summary>
        private bool m_GotHit;
        private float m_ShowingHitTime;
        #endregion

        public BonePoseCollector BonePoseCollector
        {
            get { return m_BonePoseCollector; }
            set { m_BonePoseCollector = value; }
        }

        public bool Skinned
        {
            get { return m_Skinned; }
            set { m_Skinned = value; }
        }

        public bool GotHit
        {
            get { return m_GotHit; }
            set
            {
                // Any assignment resets the timer, so setting true again during a flash restarts
                // the full 80 ms window.
                m_GotHit = value;
                m_ShowingHitTime = 0.0f;
            }
        }

        /// <summary>
        /// Name of a bone pose; the empty default leaves the audio emitter where the base class put
        /// it.
        /// </summary>
        protected string m_BoneAudioEmitter = "";

        #region AnimatedGameObject()
        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="skinned">true, if the game object is animated</param>
        public AnimatedGameObject(bool skinned)
            : base()
        {
            m_Skinned = skinned;
            // Objects that are not skinned keep whatever technique the base constructor chose.
            if (skinned) Technique = TECHNIQUE.Animation;
        }
        #endregion

        public string BoneAudioEmitter
        {
            set { m_BoneAudioEmitter = value; }
        }

        #region Load(string filename, Effect shader)
        /// <summary>
        /// laod model and bones
        /// </summary>
        /// <param name="filename">filename of the model</param>
        /// <param name="shader">shader, passed on to the base class</param>
        override public void Load(string filename, Effect shader)
        {
            base.Load(filename, shader);
            Animator = new ModelAnimator(GameObject.Game, Model);
            // Visible is cleared and Enabled set; Draw below sets the effect parameters and then
            // calls Animator.Draw itself, while Enabled serves as the on/off switch checked there.
            Animator.Visible = false;
            Animator.Enabled = true;
        }
        #endregion

        #region Draw(GameTime gameTime, Matrix? view, Matrix? projection)
        /// <summary>
        /// Draw the model, a model may have multiple meshes, loop through each mesh
        /// then for each effect (usually the same as the number of meshes, but not always)
        /// </summary>
        /// <param name="gameTime">provides snapshot of timing values</param>
        /// <param name="view">the camera's view matrix</param>
        /// <param name="projection">the camera's projection matrix</param>
        override public void Draw(GameTime gameTime, Matrix? view, Matrix? projection)
        {
                // A disabled animator skips the whole draw, shadow map pass included.
                if (!Animator.Enabled) return;

                // Null matrices fall back to the camera's, so callers pass explicit ones only for
                // passes such as the shadow map.
                if (!view.HasValue) view = Camera.View;
                if (!projection.HasValue) projection = Camera.Projection;

                foreach (ModelMesh mesh in Animator.Model.Meshes)
                {
                    foreach (Effect effect in mesh.Effects)
                    {
                            effect.Parameters["View"].SetValue(view.Value);
                            effect.Parameters["Projection"].SetValue(projection.Value);

                            // Textures are only bound for the normal pass; the shadow map pass
                            // needs just the matrices and technique.
                            if (!m_RenderShadowMap)
                            {
                                // Only meshes whose Tag is a string-keyed dictionary get textures
                                // here; the `is` check also rejects null, and other meshes keep
                                // the texture the effect already holds.
                                if ((mesh.Tag != null) && (mesh.Tag is Dictionary<string,object>))
                                {
                                    Dictionary<string,object> l_Properties = (Dictionary<string,object>) mesh.Tag;
                                    effect.Parameters["DiffuseTexture"].SetValue(
                                        (Texture2D) l_Properties["DiffuseTexture"]);
                                    effect.Parameters["SpecularTexture"].SetValue(m_SpecularTexture);
                                }
                            }
                        // Precedence: a shadow map pass beats the hit flash, which beats the
                        // object's own technique; skinned models need the animated shadow variant.
                        if (m_RenderShadowMap)
                        {
                            if (m_Skinned)
                            {
                                effect.CurrentTechnique =
                                effect.Techniques[EffectHelper.GetTechnique(TECHNIQUE.AnimationShadowMap)];
                            }
                            else effect.CurrentTechnique = 
                                effect.Techniques[EffectHelper.GetTechnique(TECHNIQUE.ShadowMap)];
                        }
                        else 
                        {
                            if (m_GotHit)
                            {
                                effect.CurrentTechnique =
                                    effect.Techniques[EffectHelper.GetTechnique(TECHNIQUE.HitAnimation)];
                            } else effect.CurrentTechnique =
                                effect.Techniques[EffectHelper.GetTechnique(Technique)];


                        }
                    }
                }
                // If m_World is still identity, the World property is used instead.
                Animator.World = (m_World == Matrix.Identity) ? World : m_World;
                Animator.Draw(gameTime);
        }
        #endregion

        #region VirtualCommon Members
        public override void Update(GameTime gameTime)
        {
            base.Update(gameTime);
            if (m_Skinned)
            {
                // position audio emitter
                if (m_BoneAudioEmitter.Length > 0)
                {
                    // Transforming the origin by the bone's absolute transform and then the
                    // animator's world matrix gives the bone's position in world space.
                    AudioEmitter.Position = Vector3.Transform(Vector3.Zero,
                        Animator.GetAbsoluteTransform( 
                            Animator.BonePoses[m_BoneAudioEmitter].Index) * Animator.World);
                }
            }

            if (m_GotHit)
            {
                // Only the Milliseconds component of the elapsed time is added; with 30 ms frames
                // the total reads 0.03, 0.06, then 0.09, so the third update passes 0.08 and ends
                // the flash.
                m_ShowingHitTime += ((float) gameTime.ElapsedGameTime.Milliseconds) / 1000.0f;

                if (m_ShowingHitTime > 80.0f / 1000.0f)
                // show the hit animation only for this constant time
                    m_GotHit = false;
            }
        }
        #endregion

        #region DisableAnimation()
        public void DisableAnimation()
        {
            // Draw returns early while this stays false.
            Animator.Enabled = false;
        }
        #endregion

        #region EnableAnimation()
        public void EnableAnimation()
        {
            Animator.Enabled = true;
        }
        #endregion

        #region Dispose(bool disposing)
        /// <summary>
        /// Releases resources
        /// </summary>
        /// <param name="disposing">Indicates if managed resources should be released</param> 
        protected virtual void Dispose(bool disposing)
        {
            // Only the animator is released, and only when called through Dispose() rather than
            // from a finalizer.
            if (disposing)
            {
                Animator.Dispose();
            }
        }
        #endregion

        #region Dispose()
        /// <summary>
        /// Releases resources
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
        #endregion
    }
}
