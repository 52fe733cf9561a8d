// Stand-in for the XNA Animation Component Library (Xclna.Xna.Animation): animators and controllers
// are game components that join Game.Components when made, so the game's base.Update advances them.
// A blank model holds no clips: a clip it lacks is blank, of zero length.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Xclna.Xna.Animation
{
    public interface IAnimationController { }

    public class AnimationInfo
    {
        public AnimationInfo(long duration)
        {
            Duration = duration;
        }

        public long Duration { get; private set; }
    }

    /// <summary>The model's clips by name and by index; a clip it lacks is a blank one.</summary>
    public class AnimationInfoCollection : SortedList<string, AnimationInfo>
    {
        public new AnimationInfo this[string name]
        {
            get
            {
                AnimationInfo info;
                return TryGetValue(name, out info) ? info : new AnimationInfo(0);
            }
        }

        public AnimationInfo this[int index]
        {
            get { return index < Count ? Values[index] : new AnimationInfo(0); }
        }
    }

    public class AnimationController : GameComponent, IAnimationController
    {
        readonly AnimationInfo m_Animation;
        long m_ElapsedTime;
        bool m_EndRaised;

        public AnimationController(Game game, AnimationInfo animation) : base(game)
        {
            m_Animation = animation;
            IsLooping = true;
            SpeedFactor = 1;
            game.Components.Add(this);
        }

        public event EventHandler AnimationEnded;

        public bool IsLooping { get; set; }
        public double SpeedFactor { get; set; }
        public long Duration { get { return m_Animation.Duration; } }
        public long ElapsedTime
        {
            get { return m_ElapsedTime; }
            set { m_ElapsedTime = value; m_EndRaised = false; }
        }

        /// <summary>Advances by the elapsed time times SpeedFactor. At the end a looping clip wraps
        /// and raises AnimationEnded each pass; a clip that does not loop stops there and raises it
        /// once, until ElapsedTime is set again.</summary>
        public override void Update(GameTime gameTime)
        {
            m_ElapsedTime += (long)(gameTime.ElapsedGameTime.Ticks * SpeedFactor);
            if (m_ElapsedTime < Duration) return;
            if (IsLooping)
            {
                m_ElapsedTime = Duration == 0 ? 0 : m_ElapsedTime % Duration;
            }
            else
            {
                m_ElapsedTime = Duration;
                if (m_EndRaised) return;
                m_EndRaised = true;
            }
            if (AnimationEnded != null) AnimationEnded(this, EventArgs.Empty);
        }
    }

    public class BonePose
    {
        public BonePose(string name, int index)
        {
            Name = name;
            Index = index;
        }

        public string Name { get; private set; }
        public int Index { get; private set; }
        public IAnimationController CurrentController { get; set; }
        public IAnimationController CurrentBlendController { get; set; }
        public float BlendFactor { get; set; }
    }

    /// <summary>One pose a bone of the model; a bone it lacks is answered by one at the root.</summary>
    public class BonePoseCollection : ReadOnlyCollection<BonePose>
    {
        readonly Dictionary<string, BonePose> m_Missing = new Dictionary<string, BonePose>();

        public BonePoseCollection(IList<BonePose> poses) : base(poses) { }

        public BonePose this[string name]
        {
            get
            {
                foreach (BonePose pose in this) if (pose.Name == name) return pose;
                BonePose missing;
                if (!m_Missing.TryGetValue(name, out missing)) m_Missing[name] = missing = new BonePose(name, 0);
                return missing;
            }
        }
    }

    public class BasicPaletteEffect : Effect
    {
        public Texture2D Texture { get; set; }
    }

    public class ModelAnimator : DrawableGameComponent
    {
        readonly Matrix[] m_BindPose;

        public ModelAnimator(Game game, Model model) : base(game)
        {
            Model = model;
            Animations = new AnimationInfoCollection();
            List<BonePose> poses = new List<BonePose>();
            foreach (ModelBone bone in model.Bones) poses.Add(new BonePose(bone.Name, bone.Index));
            BonePoses = new BonePoseCollection(poses);
            m_BindPose = new Matrix[model.Bones.Count];
            model.CopyAbsoluteBoneTransformsTo(m_BindPose);
            World = Matrix.Identity;
            game.Components.Add(this);
        }

        public Model Model { get; private set; }
        public AnimationInfoCollection Animations { get; private set; }
        public BonePoseCollection BonePoses { get; private set; }
        public Matrix World { get; set; }

        /// <summary>The bone's absolute transform in the model's bind pose.</summary>
        public Matrix GetAbsoluteTransform(int boneIndex)
        {
            return m_BindPose[boneIndex];
        }
    }
}
