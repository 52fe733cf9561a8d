/*
 * Runs the OilRig level frame by frame through GameRun and checks it as a player would meet it:
 * enemy groups waking, firing and dying, zones that open a door or save, the shop, both Electrify
 * minigames, the crane arm and the boss. PlayAt starts each scenario: it begins a new game, lays a
 * floor at the hero's height, places him and runs two frames. Private fields of the level and the
 * managers are read by name through GameRun.Field and Rig, so a renamed field breaks these tests.
 * Input goes through Mouse.SetState, Keyboard.SetKey and GameRun's Press and Type, while
 * HeroData's static health and scrap are set directly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bash.Enemies;
using Bash.HeroNS;
using Bash.HUDNS;
using Bash.Levels;
using Bash.Managers;
using Bash.Minigames;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Xunit;

namespace Bash.Tests
{
    /// <summary>The level as Main and OilRig run it, on a floor the test lays under the hero.</summary>
    public class WorldTests
    {
        /// <summary>
        /// Stands the hero at position on a floor at position.Y, with a height of 2.27. The two
        /// frames let the level update once with him there before the caller asserts anything.
        /// </summary>
        static GameRun PlayAt(Vector3 position)
        {
            var run = new GameRun();
            run.StartNewGame();
            GameRun.Ground(position.Y);
            GameRun.GiveHeight(Main.GetHero(), 2.27f);
            Main.GetHero().Reset(position);
            run.Frames(2);
            return run;
        }

        /// <summary>
        /// Reads a private field of the current level by name. The cast to T throws if the field
        /// holds another type.
        /// </summary>
        static T Rig<T>(string field)
        {
            return (T)GameRun.Field(Main.GetCurrentLevel(), field);
        }

        /// <summary>
        /// Sets the hero's yaw so that he looks at target across the ground plane. A target
        /// straight along -Z gives to = (0, 0, -1) and Atan2(0, 1) = 0, so a yaw of zero looks down
        /// -Z. CalcDirection comes after the yaw is set so that the direction follows the new
        /// rotation.
        /// </summary>
        static void Face(Vector3 target)
        {
            Vector3 to = target - Main.GetHero().Position;
            Main.GetHero().Rotation.Y = (float)Math.Atan2(-to.X, -to.Z);
            Main.GetHero().CalcDirection();
        }

        /// <summary>Frames in which the hero's health is kept full, so the enemies' fire does not
        /// end the test.</summary>
        static void Unhurt(GameRun run, int frames)
        {
            for (int i = 0; i < frames; i++)
            {
                // All four parts are reset before each frame, so no single frame's damage can
                // build up across frames.
                HeroData.HealthTorso = HeroData.HealthArms = HeroData.HealthLegs = HeroData.HealthHelmet = 100;
                run.Frames(1);
            }
        }

        [Fact]
        public void EnemiesWakeInTheirZoneCloseInFireAndDieIntoACollectedGhost()
        {
            // The hero starts away from the lower island-2 group, so the group is still inactive
            // at the first check.
            using (var run = PlayAt(new Vector3(-20, 0, -60)))
            {
                var group = Rig<EnemyGroup>("m_Eiland2BenedenGroep");
                var enemies = (List<Enemy>)GameRun.Field(group, "m_Enemies");
                // Each enemy is given a height of 2, in the same way PlayAt gives the hero his.
                enemies.ForEach(e => GameRun.GiveHeight(e, 2));
                Assert.False(group.IsActive());

                // The group's invisible zone.
                Main.GetHero().Reset(new Vector3(-11, 0, -71));
                // Two frames inside the zone are enough to activate the group.
                run.Frames(2);
                Assert.True(group.IsActive());

                // They fire on the hero, then turn to him and roll up to about 15 units.
                run.Frames(100);
                // Only torso damage is checked, as the sign that the group has fired.
                Assert.True(HeroData.HealthTorso < 100, "torso " + HeroData.HealthTorso);

                // A gun's shot leaves the wrist of the arm whose fire clip plays, the left one
                // for fire1 and the right one for fire2, and the next shot the other wrist.
                EnemyGun gun = enemies.OfType<EnemyGun>().First();
                // A bare model of three bones with no meshes. The left wrist sits at x = -1 and
                // the right at x = +1, so a bullet's X shows which wrist it left.
                var root = new ModelBone("Root", 0, null);
                var wrists = new[] { root, new ModelBone("b_pols_links", 1, root), new ModelBone("b_pols_rechts", 2, root) };
                wrists[1].Transform = Matrix.CreateTranslation(-1, 0, 0);
                wrists[2].Transform = Matrix.CreateTranslation(1, 0, 0);
                // The gun's animator is swapped for one over this model, so the shot's start comes
                // from these bones.
                gun.Animator = new Xclna.Xna.Animation.ModelAnimator(run.Game, new Model(wrists, new ModelMesh[0]));
                var bullets = (List<Bash.Bullets.Bullet>)GameRun.Field(typeof(BulletManager), "m_Bullets");
                var fire1 = (Xclna.Xna.Animation.AnimationController)GameRun.Field(gun, "m_AnimationFire1");
                var sides = new List<float>();
                for (int shot = 0; shot < 2; shot++)
                {
                    // fire1 is turned off before each Reload, so its Enabled afterwards shows
                    // which clip that Reload started. The assert expects X = -1 when fire1 plays
                    // and +1 otherwise, to three decimals.
                    fire1.Enabled = false;
                    // Reload is non-public, so it is called through reflection on Enemy.
                    typeof(Enemy).GetMethod("Reload", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(gun, null);
                    sides.Add(bullets.Last().Position.X);
                    Assert.Equal(fire1.Enabled ? -1 : 1, sides.Last(), 3);
                }
                // The two shots in a row must leave from different wrists.
                Assert.NotEqual(sides[0], sides[1]);
                Main.GetHero().Reset(new Vector3(0, 0, -85));
                // 1200 frames with the hero kept whole give the group time to close in on his new
                // spot.
                Unhurt(run, 1200);
                foreach (Enemy enemy in enemies)
                {
                    // Each enemy ends up between 13.5 and 16.5 units away, around the 15 units
                    // named above.
                    Assert.InRange(Vector3.Distance(enemy.Position, Main.GetHero().Position), 13.5f, 16.5f);
                }

                // Auto-aim takes a shot roughly towards the group to its nearest enemy.
                Enemy target = enemies.OrderBy(e => Vector3.Distance(e.Position, Main.GetHero().Position)).First();
                // The group's total health before the shot. Only the total is compared, not which
                // enemy lost it.
                int health = enemies.Sum(e => e.Health);
                // The hero is turned 2 units to one side of the target, so a hit shows that the
                // aim was pulled onto the enemy.
                Face(target.Position + new Vector3(2, 0, 0));
                // The button is down for a single frame and then released, so the click makes one
                // shot.
                Mouse.SetState(512, 384, ButtonState.Pressed, 0);
                run.Frames(1);
                Mouse.SetState(512, 384, ButtonState.Released, 0);
                run.Frames(60);
                // The one shot takes exactly 10 off the group's total.
                Assert.Equal(health - 10, enemies.Sum(e => e.Health));

                // At 0 health one more hit starts its death; it drops scrap and leaves a ghost
                // that flies to the hero and is collected for its points.
                target.Health = 0;
                int scrap = HeroData.ScrapAmount;
                // The manager's list of ghosts. It is empty before the kill and is read again
                // after the ghost is collected.
                var ghosts = (List<Enemy>)GameRun.Field(typeof(EnemyGroupManager), "m_EnemyGhosts");
                Face(target.Position);
                Mouse.SetState(512, 384, ButtonState.Pressed, 0);
                run.Frames(1);
                Mouse.SetState(512, 384, ButtonState.Released, 0);
                // Waits at most 60 frames, stopping at the frame the ghost appears.
                for (int i = 0; i < 60 && ghosts.Count == 0; i++) run.Frames(1);
                Assert.True(target.Dying);
                Assert.Single(ghosts);
                // 400 frames give the ghost time to reach the hero. Health is kept full because
                // the rest of the group is still firing.
                Unhurt(run, 400);
                Assert.DoesNotContain(target, enemies);
                var pickups = (System.Collections.IList)GameRun.Field(typeof(PickupManager), "m_Pickups");
                // At least one SCRAP pickup must now be held by the pickup manager.
                Assert.Contains(pickups.Cast<Bash.Pickups.Pickup>(), p => p.GetPickupType() == Bash.Pickups.PickupType.SCRAP);
                Assert.Empty(ghosts);
                // The ghost's points are added on top of the scrap held before the kill, for
                // example 40 + PointsWhenKilled.
                Assert.Equal(scrap + target.PointsWhenKilled, HeroData.ScrapAmount);
            }
        }

        [Fact]
        public void ObjectLoadedWhereItStandsHasItsBoxThere()
        {
            using (var run = new GameRun())
            {
                // A bullet's model of one mesh of radius 0.5 at its origin.
                var root = new ModelBone("Root", 0, null);
                // One mesh whose bounding sphere has radius 0.5 and sits at the model's origin.
                var model = new Model(new[] { root }, new[] { new ModelMesh(root, new BoundingSphere(Vector3.Zero, 0.5f), new ModelMeshPart[0]) });
                ((Dictionary<string, object>)GameRun.Field(Bash.GameObjects.GameObject.Content, "m_Loaded"))["Models/Weapons/bullet"] = model;
                var bullet = new Bash.Bullets.BulletFroster();
                bullet.Init(new Vector3(10, 0, 0), Vector3.Zero, Main.GetHero(), null);
                // The sphere's cube of half-side 0.5 moved to the spawn point: 10 ± 0.5 gives 9.5
                // to 10.5 on X, and 0 ± 0.5 gives -0.5 to 0.5 on Y and Z.
                Assert.Equal(new BoundingBox(new Vector3(9.5f, -0.5f, -0.5f), new Vector3(10.5f, 0.5f, 0.5f)), bullet.BoundingBox);
            }
        }

        [Fact]
        public void ElevatorSwitchAsksForTheIslandsEnemiesFirst()
        {
            using (var run = PlayAt(new Vector3(-3.8f, 15.8f, -146.6f)))
            {
                // Pad Y is pressed at the switch while the island-2 groups are still present. No
                // minigame loads and a HUD message is shown instead.
                run.PressPad(Buttons.Y);
                Assert.False(MinigameManager.IsGameLoaded());
                Assert.True(HUD.HasInformaticMessages());
            }
        }

        [Fact]
        public void GarageDoorZoneOpensItsDoorOnEntryOnce()
        {
            using (var run = PlayAt(new Vector3(210, 15.8f, -530)))
            {
                var zones = Rig<List<HotZone>>("m_HotZones");
                // The zone count before entry, used to show that the door's zone goes away.
                int count = zones.Count;
                int opened = 0;
                // The handler counts finished runs of the first door's opening clip.
                Rig<Xclna.Xna.Animation.AnimationController>("m_GaragePoortenOpenFirstDoor").AnimationEnded += (s, e) => opened++;
                Main.GetHero().Reset(new Vector3(210, 15.8f, -550));
                run.Frames(3);
                // Three frames in the zone finish the opening exactly once.
                Assert.Equal(1, opened);
                // The zone leaves m_HotZones after it fires, so one fewer zone remains.
                Assert.Equal(count - 1, zones.Count);
            }
        }

        [Fact]
        public void ShopBuysUnitsRepairsFullyAndKeepsTheSpentScrap()
        {
            using (var run = PlayAt(new Vector3(6.1f, 15.8f, -306.5f)))
            {
                // 200 scrap, a helmet at 50 and a torso at 95. At 10 scrap a unit, these numbers
                // make the full helmet repair below too dear.
                HeroData.ScrapAmount = 200;
                HeroData.HealthHelmet = 50;
                HeroData.HealthTorso = 95;
                // Space held while the shop opens, then kept down: it buys on after half a second.
                Keyboard.SetKey(Keys.Space, true);
                Keyboard.SetKey(Keys.F, true);
                run.Frames(3);
                Keyboard.SetKey(Keys.F, false);
                Assert.Equal(GAMESCREENTYPE.VENDOMATIC, run.Screen);
                // Space is held 60 more frames to reach the repeated buying.
                run.Frames(60);
                Keyboard.SetKey(Keys.Space, false);
                run.Frames(2);
                // The hold buys between 1 and 10 units. The exact count depends on the repeat
                // rate, so the result is kept for the checks below.
                Assert.InRange(HeroData.HealthHelmet, 51, 60);
                float helmet = HeroData.HealthHelmet;

                // One press buys one unit for 10 scrap.
                run.Type(Keys.Space);
                // A single press buys exactly one unit.
                Assert.Equal(helmet + 1, HeroData.HealthHelmet);

                // Right is the torso: Enter repairs it fully, 5 units for 50.
                run.Type(Keys.Right, Keys.Enter);
                // Five units take the torso from 95 to 100, for 5 × 10 = 50 scrap.
                Assert.Equal(100, HeroData.HealthTorso);

                // Back on the helmet, a full repair costs more than is left and buys nothing.
                run.Type(Keys.Left, Keys.Enter);
                // If the hold had bought 5 units, the helmet is at 56 and 200 - 60 - 50 = 90 scrap
                // is left, while a full repair needs 44 units, or 440. So the helmet stays at 56.
                Assert.Equal(helmet + 1, HeroData.HealthHelmet);

                run.Type(Keys.Escape);
                // Escape closes the shop and leaves no screen open.
                Assert.Equal(GAMESCREENTYPE.NONE, run.Screen);
                // Units bought for the helmet times 10, plus the torso's 50, come off the 200. In
                // the example above, that leaves 90.
                Assert.Equal(200 - 10 * (helmet + 1 - 50) - 50, HeroData.ScrapAmount);
            }
        }

        [Fact]
        public void SaveZoneStoresTheRespawnPointAndScrapOnce()
        {
            using (var run = PlayAt(new Vector3(-7, 15.8f, -260)))
            {
                // The hero starts at -260, outside the save zone, and is moved into it here.
                Main.GetHero().Reset(new Vector3(-7, 15.8f, -276));
                // Scrap is set after the move but before the frames, so the save records 70.
                HeroData.ScrapAmount = 70;
                run.Frames(3);
                // The stored respawn point is compared exactly with the point the level records,
                // not with where the hero was put.
                Assert.Equal(new Vector3(-7.048f, 15.770f, -276.569f), Level.LastSavePosition);
                Assert.Equal(70, HeroData.ScrapAmountAtLastSavePoint);
                Assert.True(HUD.HasInformaticMessages());

                // Still in the zone with more scrap: nothing is saved again.
                HeroData.ScrapAmount = 90;
                run.Frames(3);
                // A second save in the same stay would have recorded 90, so 70 shows that none
                // happened.
                Assert.Equal(70, HeroData.ScrapAmountAtLastSavePoint);
            }
        }

        /// <summary>Plays the running Electrify wave as a player would: each orb's own key, A, B,
        /// X or Y, pressed once it is in the hot band; a wrong key every frame when told to.</summary>
        static void PlayElectrify(GameRun run, bool wrongKeys)
        {
            var keys = new[] { Keys.A, Keys.B, Keys.X, Keys.Y };
            // Plays until the minigame unloads. The cap of 60 × 120 frames keeps a game that never
            // ends from holding up the test.
            for (int frame = 0; frame < 60 * 120 && MinigameManager.IsGameLoaded(); frame++)
            {
                var game = GameRun.Field(typeof(MinigameManager), "m_Minigame");
                // The current wave and its orbs are read again each frame, since both change as
                // the game goes on.
                var orbs = (System.Collections.IList)GameRun.Field(GameRun.Field(game, "m_CurrentWave"), "m_ActiveOrbs");
                Keys? press = null;
                foreach (Bash.Minigames.ElectrifyNS.Orb orb in orbs)
                {
                    // Picks the first orb that is inside HOTZONE and is neither fading nor past
                    // the zone.
                    if (!orb.IsFading && !orb.PassedHotzone && Bash.Minigames.ElectrifyNS.Electrify.HOTZONE.Contains(orb.GetPosition()))
                    {
                        // An orb type's number indexes keys, so type 0 needs A and type 3 needs Y.
                        press = keys[(int)orb.GetOrbType()];
                        // The wrong key is the next one round: type 3 gets keys[0], which is A,
                        // and never its own key.
                        if (wrongKeys) press = keys[((int)orb.GetOrbType() + 1) % 4];
                        break;
                    }
                }
                foreach (Keys key in keys) Keyboard.SetKey(key, false);
                // All four keys are released each frame, and the chosen one is down only on even
                // frames. Each press is therefore a fresh key-down after a frame with the key up.
                if (press.HasValue && frame % 2 == 0) Keyboard.SetKey(press.Value, true);
                HeroData.HealthTorso = 100;
                run.Frames(1);
            }
            // All keys are released at the end, so none stays down for the steps that follow.
            foreach (Keys key in keys) Keyboard.SetKey(key, false);
        }

        [Fact]
        public void ElevatorMinigameWonAfterTheIslandIsClearedThenItsCutsceneCanBeSkipped()
        {
            using (var run = PlayAt(new Vector3(-3.8f, 15.8f, -146.6f)))
            {
                // The three island-2 groups defeated.
                var groups = (List<EnemyGroup>)GameRun.Field(typeof(EnemyGroupManager), "m_EnemyGroups");
                // Taking the three groups out of the manager's list is how the test counts them as
                // defeated.
                groups.Remove(Rig<EnemyGroup>("m_Eiland2BenedenGroep"));
                groups.Remove(Rig<EnemyGroup>("m_Eiland2BovenGroep"));
                groups.Remove(Rig<EnemyGroup>("m_Eiland2BovenDakGroep"));
                int scrap = HeroData.ScrapAmount;

                // F held for two frames at the switch starts the minigame.
                Keyboard.SetKey(Keys.F, true);
                run.Frames(2);
                Keyboard.SetKey(Keys.F, false);
                Assert.True(MinigameManager.IsGameLoaded());
                // The start message holds the first orb until Space.
                var wave = GameRun.Field(GameRun.Field(typeof(MinigameManager), "m_Minigame"), "m_CurrentWave");
                var first = (Bash.Minigames.ElectrifyNS.Orb)((System.Collections.IList)GameRun.Field(wave, "m_ActiveOrbs"))[0];
                run.Frames(120);
                // After 120 frames, the first orb is still at Y = -10.
                Assert.Equal(-10, first.GetPosition().Y);
                run.Press(Keys.Space);

                PlayElectrify(run, false);
                Assert.False(MinigameManager.IsGameLoaded());
                // Winning adds at least 300 to the scrap held before the game.
                Assert.True(HeroData.ScrapAmount >= scrap + 300, "scrap " + HeroData.ScrapAmount);
                // After the win, the switch's zone is gone from the level's zones.
                Assert.DoesNotContain(Rig<HotZone>("m_ElevatorSwitch"), Rig<List<HotZone>>("m_HotZones"));

                // Its cutscene: no control for the hero; Space skips once the bars are in.
                var level = Main.GetCurrentLevel();
                Assert.True(level.IsInCutSceneMode());
                run.Press(Keys.Space);
                // The first Space comes before the black borders are fully in, so the cutscene
                // goes on.
                Assert.True(level.IsInCutSceneMode());
                while (level.BlackBordersHeight < Bash.Levels.Level.MAX_HEIGHT_BLACK_BORDERS) run.Frames(1);
                Vector3 held = Main.GetHero().Position;
                Keyboard.SetKey(Keys.Left, true);
                run.Frames(3);
                Keyboard.SetKey(Keys.Left, false);
                // Holding Left for three frames leaves the hero's X unchanged to three decimals.
                Assert.Equal(held.X, Main.GetHero().Position.X, 3);
                run.Press(Keys.Space);
                run.Frames(30);
                Assert.False(level.IsInCutSceneMode());
                // About 30 frames after the skip, the hero is at Z ≈ -275.96, far from the switch
                // at -146.6.
                Assert.Equal(-275.9555f, Main.GetHero().Position.Z, 1);
            }
        }

        [Fact]
        public void CraneMinigameLostOnWrongKeysCanBeTriedAgain()
        {
            // The hero is placed at the crane's switch.
            using (var run = PlayAt(new Vector3(218.5f, 15.8f, -316.5f)))
            {
                Keyboard.SetKey(Keys.F, true);
                run.Frames(2);
                Keyboard.SetKey(Keys.F, false);
                Assert.True(MinigameManager.IsGameLoaded());
                // Every press is the wrong key, so the game is lost.
                PlayElectrify(run, true);
                Assert.False(MinigameManager.IsGameLoaded());
                // A lost game starts no cutscene and keeps the switch's zone, so it can be used
                // again.
                Assert.False(Main.GetCurrentLevel().IsInCutSceneMode());
                Assert.Contains(Rig<HotZone>("m_KraanSwitch"), Rig<List<HotZone>>("m_HotZones"));

                Keyboard.SetKey(Keys.F, true);
                run.Frames(2);
                Keyboard.SetKey(Keys.F, false);
                // The same F press loads the minigame a second time.
                Assert.True(MinigameManager.IsGameLoaded());
            }
        }

        [Fact]
        public void CraneArmCarriesTheHeroAndTheCameraFollows()
        {
            // The hero is placed on the crane arm at a height of 15.4.
            using (var run = PlayAt(new Vector3(60, 15.4f, -304.7f)))
            {
                Vector3 start = Main.GetHero().Position;
                run.Frames(60);
                Assert.Equal(Bash.CameraNS.CameraMovement.FOLLOW, Bash.CameraNS.Camera.CameraMovement);
                // In 60 frames the arm carries him more than 5 units while his height stays at
                // 15.4.
                Assert.True(Vector3.Distance(start, Main.GetHero().Position) > 5, "moved to " + Main.GetHero().Position);
                Assert.Equal(15.4f, Main.GetHero().Position.Y, 1);
                // The camera looks at a point within 1.5 units of 2.5 above the hero.
                Assert.True(Vector3.Distance(Bash.CameraNS.Camera.Lookat, Main.GetHero().Position + new Vector3(0, 2.5f, 0)) < 1.5f);

                // The arm's box encloses its turned corners.
                var arm = Rig<Bash.Utils.OOBB>("m_KraanBB");
                // Each corner of the arm's local box is moved by arm.World. A tiny sphere at that
                // point must touch TranslatedAABB, so the point lies inside or on the box.
                foreach (Vector3 corner in arm.AABB.GetCorners())
                {
                    Vector3 turned = Vector3.Transform(corner, arm.World);
                    Assert.True(arm.TranslatedAABB.Intersects(new BoundingSphere(turned, 0.001f)), "corner " + turned);
                }
                // A box stands around its centre before it is ever turned, and follows a new one.
                var box = new Bash.Utils.OOBB(new Vector3(18, 15, -307), new Vector3(106, 24, -302), new Vector3(62, 0, -304));
                Assert.Equal(new Vector3(106, 24, -302), box.TranslatedAABB.Max);
                box.Rotation = Matrix.Identity;
                box.Center += new Vector3(10, 0, 0);
                // With an identity rotation, moving Center 10 along X moves Max by the same 10,
                // from 106 to 116.
                Assert.Equal(new Vector3(116, 24, -302), box.TranslatedAABB.Max);

                // Off the arm the camera eases again.
                Main.GetHero().Reset(new Vector3(60, 15.4f, -330));
                run.Frames(2);
                Assert.Equal(Bash.CameraNS.CameraMovement.EASE_OUT, Bash.CameraNS.Camera.CameraMovement);
            }
        }

        [Fact]
        public void BossIntroThenAlternatingAttacksThenDeathFinaleAndCredits()
        {
            // This spot starts the boss intro at once, so the cutscene is already on after
            // PlayAt's two frames.
            using (var run = PlayAt(new Vector3(354, 11, -548)))
            {
                var level = Main.GetCurrentLevel();
                var boss = (Bash.Bosses.OilRigBoss)level.Boss;
                GameRun.GiveHeight(boss, 6);
                Assert.True(level.IsInCutSceneMode());
                // Waits at most 6000 frames for the intro to end.
                for (int i = 0; i < 6000 && level.IsInCutSceneMode(); i++) run.Frames(1);
                Assert.False(level.IsInCutSceneMode());
                // The intro leaves the respawn point at the arena, to two decimals.
                Assert.Equal(0, Vector3.Distance(new Vector3(470.17f, 1f, -448.683f), Level.LastSavePosition), 2);
                // The floor is laid again at a height of 1, the Y of that respawn point.
                GameRun.Ground(1);
                Assert.True(boss.EnemyGroup.IsActive());

                // Cannon shots, then minigun bursts, then the cannon again.
                var modes = new List<Bash.Bosses.OilRigBossAttack> { boss.AttackMode };
                // Records each change of AttackMode, for at most 60 × 60 frames, until three modes
                // have been seen.
                for (int i = 0; i < 60 * 60 && modes.Count < 3; i++)
                {
                    Unhurt(run, 1);
                    if (boss.AttackMode != modes.Last()) modes.Add(boss.AttackMode);
                }
                Assert.Equal(new[] { Bash.Bosses.OilRigBossAttack.CANON, Bash.Bosses.OilRigBossAttack.MINIGUN, Bash.Bosses.OilRigBossAttack.CANON }, modes.ToArray());

                // Shots take its health down from 4000; at 0 one more hit starts its death.
                for (int shot = 0; shot < 2; shot++)
                {
                    var bullet = new Bash.Bullets.BulletFroster();
                    // The bullet starts 1 unit above the boss with zero velocity and belongs to
                    // the hero, so it hits without any aiming.
                    bullet.Init(boss.Position + new Vector3(0, 1, 0), Vector3.Zero, Main.GetHero(), null);
                    Bash.Managers.BulletManager.Add(bullet);
                    Unhurt(run, 2);
                    if (shot == 0)
                    {
                        // One hit takes 10 off the boss's 4000.
                        Assert.Equal(3990, boss.Health);
                        // Health is set to 0, so the second bullet is the hit that starts the
                        // death.
                        boss.Health = 0;
                    }
                }
                Assert.True(boss.Dying);
                // Waits at most 60 × 60 frames for the finale to reach the credits, with the hero
                // kept whole.
                for (int i = 0; i < 60 * 60 && run.Screen != GAMESCREENTYPE.CREDITS; i++) Unhurt(run, 1);
                Assert.True(level.IsFinished);
                Assert.Equal(GAMESCREENTYPE.CREDITS, run.Screen);
            }
        }
    }
}
